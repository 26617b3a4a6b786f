Namespace Passwordstate

Public Class Common

    ' Without a signed-in session, sends the browser to the sign-in page, which returns to path.
    Public Shared Sub QuerySessionStatus(path As String)
        If HttpContext.Current.Session("UserID") Is Nothing Then
            HttpContext.Current.Response.Redirect(FormsAuthentication.LoginUrl & "?ReturnUrl=" & HttpUtility.UrlEncode(path))
        End If
    End Sub

    Public Shared Function ReturnCSSStyling() As String
        Return "<style type=""text/css"">.stLink{color:#1a5fb4} .stLink_Disabled{color:#999}</style>"
    End Function

    ' Runs sql on the database of Web.config's connection string, values bound to @p0, @p1, ...
    Friend Shared Function Query(sql As String, ParamArray values() As Object) As DataTable
        Dim settings = ConfigurationManager.ConnectionStrings("Database")
        Dim factory = DbProviderFactories.GetFactory(settings.ProviderName)
        Using connection = factory.CreateConnection()
            connection.ConnectionString = settings.ConnectionString
            connection.Open()
            Dim command = connection.CreateCommand()
            command.CommandText = sql
            For i = 0 To values.Length - 1
                Dim parameter = command.CreateParameter()
                parameter.ParameterName = "@p" & i
                parameter.Value = If(values(i), DBNull.Value)
                command.Parameters.Add(parameter)
            Next
            Dim adapter = factory.CreateDataAdapter()
            adapter.SelectCommand = command
            Dim table As New DataTable
            adapter.Fill(table)
            Return table
        End Using
    End Function

    ' The first value that sql returns, or "" when it returns no row.
    Friend Shared Function QueryValue(sql As String, ParamArray values() As Object) As String
        Dim table = Query(sql, values)
        Return If(table.Rows.Count > 0, table.Rows(0)(0).ToString(), "")
    End Function

End Class
End Namespace
