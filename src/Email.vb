Namespace Passwordstate

    Public Class Email

        ' Mails the list's administrators that the password should be reset.
        Public Shared Sub RecommendPasswordReset(ByVal passwordListID As Integer, ByVal passwordID As Integer, ByVal passwordList As String, ByVal title As String,
                                                 ByVal additionalInformation As String)
            SendToAdministrators(passwordListID, "Password Reset Recommended - " & title, "Access to the password '" & title & "' (ID " & passwordID & ") in the password list '" &
                                 passwordList & "' was removed: it is recommended that the password be reset." & vbCrLf & additionalInformation)
        End Sub

        ' Mail goes to the pickup folder of Web.config, mapped under the site.
        Friend Shared Sub SendToAdministrators(ByVal passwordListID As Integer, ByVal subject As String, ByVal body As String)
            Dim message As New MailMessage With {.Subject = subject, .Body = body}
            For Each administrator As DataRow In Common.Query("SELECT u.EmailAddress FROM PasswordListsACL a JOIN Users u ON u.UserID = a.UserID " &
                                                              "WHERE a.PasswordListID = @p0 AND a.Permissions = 'A' AND u.EmailAddress <> ''", passwordListID).Rows
                message.To.Add(administrator("EmailAddress").ToString())
            Next
            If message.To.Count = 0 Then Return
            Dim client As New SmtpClient
            client.PickupDirectoryLocation = HttpContext.Current.Server.MapPath(client.PickupDirectoryLocation)
            IO.Directory.CreateDirectory(client.PickupDirectoryLocation)
            client.Send(message)
        End Sub

    End Class

End Namespace
