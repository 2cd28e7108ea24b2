' Stand-in for the vmimeNET mail library, which no registry serves: only the members that
' AltaWeb calls. MimeKit builds the message; Smtp.vb sends it with MailKit.
Public Class EmailBuilder
    Implements IDisposable

    Public Enum eHeaderField
        ReplyTo
    End Enum

    Friend ReadOnly Message As New MimeMessage()

    ' from is "Name<address>".
    Public Sub New(from As String, subject As String)
        Message.From.Add(MailboxAddress.Parse(from))
        Message.Subject = subject
    End Sub

    Public Sub AddTo(address As String)
        Message.To.Add(MailboxAddress.Parse(address))
    End Sub

    Public Sub SetPlainText(text As String)
        Message.Body = New TextPart("plain") With {.Text = text}
    End Sub

    ' The field is written as given, under MimeKit's header of the same name.
    Public Sub SetHeaderField(field As eHeaderField, value As String)
        Message.Headers([Enum].Parse(GetType(HeaderId), field.ToString())) = value
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Message.Dispose()
    End Sub
End Class
