Namespace Passwordstate

Public Class Password

    Public Shared Function ReturnPasswordTitle(passwordID As Integer) As String
        ' Gives "" when no password has this ID.
        Return Common.QueryValue("SELECT Title FROM Passwords WHERE PasswordID = @p0", passwordID)
    End Function

    ' The password's access list: one row for each user account or security group that may see it.
    Public Shared Function QueryPasswordsACL(passwordID As Integer, passwordListID As Integer) As DataTable
        ' COALESCE takes the user's name and site for a user entry and the group's for a group
        ' entry. Joining Passwords on the list ID returns no rows when the password is not in that
        ' list. Ordering by name gives the grid's default order.
        Return Common.Query("SELECT a.PasswordACLID, a.Permissions, a.SecurityGroupID, g.ADSecurityGroup, a.UserID, " &
                            "COALESCE(u.FullName, g.SecurityGroupName) AS UserSecurityGroup, a.AccessExpiresAt, a.AccessExpiresOnPasswordChange, " &
                            "a.ResetPasswordAccessExpires, COALESCE(u.SiteID, g.SiteID) AS SiteID, a.AccessNotes " &
                            "FROM PasswordsACL a JOIN Passwords p ON p.PasswordID = a.PasswordID " &
                            "LEFT JOIN Users u ON u.UserID = a.UserID LEFT JOIN SecurityGroups g ON g.SecurityGroupID = a.SecurityGroupID " &
                            "WHERE a.PasswordID = @p0 AND p.PasswordListID = @p1 ORDER BY UserSecurityGroup", passwordID, passwordListID)
    End Function

    Public Shared Sub ModifyPasswordAccess(passwordACLID As Integer, memberType As String, memberID As String, passwordListID As Integer,
                                           passwordList As String, passwordID As Integer, title As String, securityGroupName As String, permissions As String)
        ' PasswordID is matched too, so an access ID that belongs to another password changes
        ' nothing, though the audit row below is still written.
        Common.Query("UPDATE PasswordsACL SET Permissions = @p0 WHERE PasswordACLID = @p1 AND PasswordID = @p2", permissions, passwordACLID, passwordID)
        ' The audit names the group when securityGroupName is not empty, else memberID. For
        ' example, "User 'bob' set to V on 'Router' in 'Network'."
        Audit("Password Permissions Modified", memberType & " '" & If(securityGroupName = "", memberID, securityGroupName) & "' set to " & permissions &
              " on '" & title & "' in '" & passwordList & "'.", passwordListID, passwordID)
    End Sub

    Public Shared Sub RemovePasswordAccess(passwordACLID As Integer, passwordID As Integer, title As String, passwordListID As Integer,
                                           passwordList As String, userID As String, securityGroupID As String)
        ' As with the update, the delete touches a row only when the access ID belongs to this
        ' password.
        Common.Query("DELETE FROM PasswordsACL WHERE PasswordACLID = @p0 AND PasswordID = @p1", passwordACLID, passwordID)
        ' An empty userID means the entry was a group, so the text names the group ID instead.
        Audit("Password Permissions Removed", If(userID <> "", "User '" & userID, "Security group ID '" & securityGroupID) & "' removed from '" & title &
              "' in '" & passwordList & "'.", passwordListID, passwordID)
    End Sub

    Private Shared Sub Audit(activity As String, description As String, passwordListID As Integer, passwordID As Integer)
        ' The acting user comes from the session, and a missing value is stored as NULL through
        ' Common.Query.
        Common.Query("INSERT INTO Auditing (UserID, Activity, Description, PasswordListID, PasswordID) VALUES (@p0, @p1, @p2, @p3, @p4)",
                     HttpContext.Current.Session("UserID"), activity, description, passwordListID, passwordID)
    End Sub

End Class
End Namespace
