Namespace Passwordstate

Public Class PasswordList

    ' The list's name where the signed-in user holds rights on the list, else "".
    Public Shared Function ReturnPasswordListName(passwordListID As Integer) As String
        ' The join on the access list makes the result "" when the user has no row for the list.
        ' With several rows, QueryValue takes the first.
        Return Common.QueryValue("SELECT l.PasswordList FROM PasswordLists l JOIN PasswordListsACL a ON a.PasswordListID = l.PasswordListID " &
                                 "WHERE l.PasswordListID = @p0 AND a.UserID = @p1", passwordListID, HttpContext.Current.Session("UserID"))
    End Function

    Public Shared Function ReturnPasswordListNameWithoutPermissionCheck(passwordListID As Integer) As String
        ' Reads the name for any list ID, whatever the current user's rights, and gives "" for an
        ' unknown ID.
        Return Common.QueryValue("SELECT PasswordList FROM PasswordLists WHERE PasswordListID = @p0", passwordListID)
    End Function

    ' Mails the list's administrators what changed between the access list taken before and the one now.
    Public Shared Sub GenerateDeltaPermissionsReport(passwordListID As Integer, passwordID As Integer, passwordList As String, title As String,
                                                     before As DataTable, passwordListReport As Boolean)
        ' Must run after the change has been saved. The before table must come from an earlier
        ' call to the same query, so that both have the same columns.
        Dim after = Password.QueryPasswordsACL(passwordID, passwordListID)
        Dim changes As String = ""
        For Each entry As DataRow In before.Rows
            ' Entries are matched by PasswordACLID, so the same user or group removed and added
            ' again shows as one removal and one addition.
            Dim current = after.Select("PasswordACLID = " & entry("PasswordACLID"))
            If current.Length = 0 Then
                changes &= "Removed: " & entry("UserSecurityGroup") & " (" & entry("Permissions") & ")" & vbCrLf
            ElseIf current(0)("Permissions") <> entry("Permissions") Then
                changes &= "Changed: " & entry("UserSecurityGroup") & " from " & entry("Permissions") & " to " & current(0)("Permissions") & vbCrLf
            End If
        Next
        For Each entry As DataRow In after.Rows
            ' Entries present only afterwards were added.
            If before.Select("PasswordACLID = " & entry("PasswordACLID")).Length = 0 Then
                changes &= "Added: " & entry("UserSecurityGroup") & " (" & entry("Permissions") & ")" & vbCrLf
            End If
        Next
        ' When nothing differs, no mail is sent.
        If changes <> "" Then
            ' For a list-wide report the subject names only the list; otherwise it reads, for
            ' example, "Router in Network".
            Email.SendToAdministrators(passwordListID, "Delta Permissions Report - " & If(passwordListReport, passwordList, title & " in " & passwordList), changes)
        End If
    End Sub

End Class
End Namespace
