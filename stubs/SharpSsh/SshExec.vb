' Replacement for the SharpSSH library's SshExec (not served by NuGet): only the members that
' Form1 calls, handing the SSH work on to the SSH.NET package.
Imports Renci.SshNet

Namespace Tamir.SharpSsh
    Public Class SshExec
        Private ReadOnly host As String
        Private ReadOnly user As String
        Private ReadOnly password As String
        Private client As SshClient

        Public Sub New(ByVal host As String, ByVal user As String, ByVal password As String)
            Me.host = host
            Me.user = user
            Me.password = password
        End Sub

        Public Sub Connect()
            client = New SshClient(host, 22, user, password)
            client.Connect()
        End Sub

        Public Function RunCommand(ByVal command As String) As String
            Return client.RunCommand(command).Result
        End Function

        Public Sub Close()
            client.Dispose()
        End Sub
    End Class
End Namespace
