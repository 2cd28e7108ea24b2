' Stand-in for the vmimeNET mail library: an SMTP session through MailKit (see EmailBuilder.vb).
Public Class Smtp
    Implements IDisposable

    Public Enum eSecurity
        SSL
    End Enum

    ReadOnly client As New SmtpClient()
    ReadOnly host As String
    ReadOnly port As Integer
    ReadOnly security As eSecurity
    Dim login As String
    Dim password As String

    ' acceptAnyCertificate accepts a server certificate that does not validate.
    Public Sub New(host As String, port As UShort, security As eSecurity, acceptAnyCertificate As Boolean)
        Me.host = host
        Me.port = port
        Me.security = security
        If acceptAnyCertificate Then client.ServerCertificateValidationCallback = Function(s, c, h, e) True
    End Sub

    Public Sub SetAuthData(login As String, password As String)
        Me.login = login
        Me.password = password
    End Sub

    ' Throws when the server can't be reached or refuses the login or the message.
    Public Sub Send(builder As EmailBuilder)
        client.Connect(host, port, If(security = eSecurity.SSL, SecureSocketOptions.SslOnConnect, SecureSocketOptions.None))
        If login IsNot Nothing Then client.Authenticate(login, password)
        client.Send(builder.Message)
        client.Disconnect(True)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        client.Dispose()
    End Sub
End Class
