Namespace Passwordstate

Public Class Email

    ' Mails the list's administrators that the password should be reset.
    Public Shared Sub RecommendPasswordReset(passwordListID As Integer, passwordID As Integer, passwordList As String, title As String,
                                             additionalInformation As String)
        ' The title, list name and extra text go into the subject and body as given, with no
        ' encoding, and additionalInformation follows the fixed sentence after one space.
        SendToAdministrators(passwordListID, "Password Reset Recommended - " & title, "Access to the password '" & title & "' (ID " & passwordID & ") in '" &
                             passwordList & "' was removed: it is recommended that the password be reset. " & additionalInformation)
    End Sub

    ' Mono's SmtpClient reads only the sender from Web.config: the delivery method and pickup folder are set here.
    Friend Shared Sub SendToAdministrators(passwordListID As Integer, subject As String, body As String)
        Dim message As New MailMessage With {.Subject = subject, .Body = body}
        ' Recipients are the users with permission 'A' on this list whose address is not empty,
        ' one address for each matching access row.
        For Each administrator As DataRow In Common.Query("SELECT u.EmailAddress FROM PasswordListsACL a JOIN Users u ON u.UserID = a.UserID " &
                                                          "WHERE a.PasswordListID = @p0 AND a.Permissions = 'A' AND u.EmailAddress <> ''", passwordListID).Rows
            message.To.Add(administrator("EmailAddress").ToString())
        Next
        ' With no administrator to write to, nothing is sent, because SmtpClient.Send throws when
        ' a message has no recipient.
        If message.To.Count = 0 Then Return
        Dim settings As Net.Configuration.SmtpSection = ConfigurationManager.GetSection("system.net/mailSettings/smtp")
        ' The pickup folder in Web.config is taken as a site path and mapped to a physical folder,
        ' so mail lands as files under the site.
        Dim client As New SmtpClient With {.DeliveryMethod = settings.DeliveryMethod,
            .PickupDirectoryLocation = HttpContext.Current.Server.MapPath(settings.SpecifiedPickupDirectory.PickupDirectoryLocation)}
        ' Does nothing when the folder exists, and creates it otherwise, since writing to a
        ' missing pickup folder fails.
        IO.Directory.CreateDirectory(client.PickupDirectoryLocation)
        client.Send(message)
    End Sub

End Class
End Namespace
