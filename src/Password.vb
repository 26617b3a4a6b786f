Namespace Passwordstate

    Public Class Password

        Public Shared Function ReturnPasswordTitle(ByVal passwordID As Integer) As String
            Return Common.QueryValue("SELECT Title FROM Passwords WHERE PasswordID = @p0", passwordID)
        End Function

        ' The password's access list: one row for each user account or security group that may see it.
        Public Shared Function QueryPasswordsACL(ByVal passwordID As Integer, ByVal passwordListID As Integer) As DataTable
            Return Common.Query("SELECT a.PasswordACLID, a.Permissions, a.SecurityGroupID, g.ADSecurityGroup, a.UserID, " &
                                "COALESCE(u.FullName, g.SecurityGroupName) AS UserSecurityGroup, a.AccessExpiresAt, a.AccessExpiresOnPasswordChange, " &
                                "a.ResetPasswordAccessExpires, COALESCE(u.SiteID, g.SiteID) AS SiteID, a.AccessNotes " &
                                "FROM PasswordsACL a JOIN Passwords p ON p.PasswordID = a.PasswordID " &
                                "LEFT JOIN Users u ON u.UserID = a.UserID LEFT JOIN SecurityGroups g ON g.SecurityGroupID = a.SecurityGroupID " &
                                "WHERE a.PasswordID = @p0 AND p.PasswordListID = @p1 ORDER BY UserSecurityGroup", passwordID, passwordListID)
        End Function

        Public Shared Sub ModifyPasswordAccess(ByVal passwordACLID As Integer, ByVal memberType As String, ByVal memberID As String, ByVal passwordListID As Integer,
                                               ByVal passwordList As String, ByVal passwordID As Integer, ByVal title As String, ByVal securityGroupName As String, ByVal permissions As String)
            Common.Query("UPDATE PasswordsACL SET Permissions = @p0 WHERE PasswordACLID = @p1 AND PasswordID = @p2", permissions, passwordACLID, passwordID)
            Audit("Password Permissions Modified", "Access of the " & memberType & " '" & If(securityGroupName = "", memberID, securityGroupName) & "' to the password '" & title &
                  "' in the password list '" & passwordList & "' changed to " & If(permissions = "M", "Modify", "View") & ".", passwordListID, passwordID)
        End Sub

        Public Shared Sub RemovePasswordAccess(ByVal passwordACLID As Integer, ByVal passwordID As Integer, ByVal title As String, ByVal passwordListID As Integer,
                                               ByVal passwordList As String, ByVal userID As String, ByVal securityGroupID As String)
            Common.Query("DELETE FROM PasswordsACL WHERE PasswordACLID = @p0 AND PasswordID = @p1", passwordACLID, passwordID)
            Audit("Password Permissions Removed", "Access of " & If(userID <> "", "the user '" & userID, "the security group ID '" & securityGroupID) & "' to the password '" & title &
                  "' in the password list '" & passwordList & "' removed.", passwordListID, passwordID)
        End Sub

        Private Shared Sub Audit(ByVal activity As String, ByVal description As String, ByVal passwordListID As Integer, ByVal passwordID As Integer)
            Common.Query("INSERT INTO Auditing (UserID, Activity, Description, PasswordListID, PasswordID) VALUES (@p0, @p1, @p2, @p3, @p4)",
                         HttpContext.Current.Session("UserID"), activity, description, passwordListID, passwordID)
        End Sub

    End Class

End Namespace
