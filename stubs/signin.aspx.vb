' Stand-in for the larger program's sign-in and passwords screens: puts the session values that the request
' gives into the session, then shows ReturnUrl in a frame under a top-level openMyRadWindow.
Public Class stubs_signin
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        For Each name As String In Request.QueryString
            Session(name) = Request.QueryString(name)
        Next
        If Session("UserCultureInfo") Is Nothing Then Session("UserCultureInfo") = ""
        If Session("CultureInfo") Is Nothing Then Session("CultureInfo") = "en-US"
        If Session("ScreenResolution") Is Nothing Then Session("ScreenResolution") = "1920x1080"
    End Sub

    Protected Function ReturnUrl() As String
        Return HttpUtility.HtmlAttributeEncode(If(Request.QueryString("ReturnUrl"), "/src/viewpasswordpermissions.aspx"))
    End Function

End Class
