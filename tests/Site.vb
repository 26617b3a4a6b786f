' Starts the site with start.sh on a free port and a new database, and stops it after the tests.
Public Class Site
    Implements IDisposable

    ''' <summary>
    ''' Resolved four directories above the test binaries; start.sh and App_Data are both found
    ''' relative to this path.
    ''' </summary>
    Public Shared ReadOnly Root As String = Path.GetFullPath(AppDomain.CurrentDomain.BaseDirectory & "/../../../..")
    Public Shared Port As Integer
    ReadOnly Server As Process

    Public Sub New()
        ' Binding to port 0 lets the OS pick a free loopback port, which is released again so the
        ' started site can bind it.
        Dim listener As New Sockets.TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Port = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        If Directory.Exists(Root & "/App_Data") Then Directory.Delete(Root & "/App_Data", True)
        Dim start As New ProcessStartInfo("bash", "start.sh") With {.WorkingDirectory = Root, .UseShellExecute = False}
        start.EnvironmentVariables("PORT") = Port
        Server = Process.Start(start)
        ' Polls the sign-in stub once a second for up to 120 tries; a WebException just means the
        ' site isn't answering yet.
        For attempt = 1 To 120
            Threading.Thread.Sleep(1000)
            Try
                WebRequest.Create("http://127.0.0.1:" & Port & "/stubs/signin.aspx").GetResponse().Close()
                Exit For
            Catch ex As WebException
            End Try
        Next
        ' File.Copy throws if security.db is missing or sample.db already exists; the App_Data
        ' deletion above keeps the target absent.
        File.Copy(Root & "/App_Data/security.db", Root & "/App_Data/sample.db")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Waits only for the kill command itself to finish, not for the server process to exit.
        Process.Start("kill", Server.Id.ToString()).WaitForExit()
    End Sub

End Class
