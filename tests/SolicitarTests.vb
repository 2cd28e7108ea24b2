''' <summary>
''' Each test types an e-mail and a mobile into an opened Main, presses Solicitar and reads back the
''' .eml files that the SMTP server in stubs wrote meanwhile. The tests check the format rejections,
''' the sender account chosen from the registry serial and its fallback, the request's fields, the
''' error shown when every login fails, and the Cerrar button.
''' </summary>
Public Class SolicitarTests
    <Fact>
    Sub BadEmailOrMobileSendsNothing()
        Dim form = Opened()
        Dim mail As String() = Nothing
        ' The expected text keeps its double space because Assert.Equal compares exactly. A mobile
        ' starting with 7 is expected to be rejected, while one starting with 6 passes.
        Assert.Equal({"Formato de  email, mal escrito"}, Solicitar(form, "farmacia.ejemplo.example", "612345678", mail))
        Assert.Empty(mail)
        Assert.Equal({"Teléfono mal escrito"}, Solicitar(form, "farmacia@ejemplo.example", "712345678", mail))
        Assert.Empty(mail)
        form.Close()
    End Sub

    ' Asks for the sign-up with a good e-mail and mobile; checks that the test message and then the
    ' request went out from the account given, and returns both.
    Function MailedFrom(account As String) As String()
        Dim form = Opened()
        Dim mail As String() = Nothing
        Assert.Equal({"Solicitud realizada"}, Solicitar(form, "farmacia@ejemplo.example", "612345678", mail))
        ' Two mails are expected, the test message first. Solicitar orders the new files by name,
        ' which the server builds from clock ticks, so that order follows arrival.
        Assert.Equal(2, mail.Length)
        Assert.Contains("From: TEST <" & account & ">", mail(0))
        Assert.Contains("From: Solicitud Alta WEB <" & account & ">", mail(1))
        form.Close()
        Return mail
    End Function

    <Fact>
    Sub RequestIsMailedFromTheSerialsAccount()
        Dim mail = MailedFrom("envio8@empresa-ejemplo.example")
        Assert.Contains("To: testSmtp@empresa-ejemplo.example", mail(0))
        Assert.Contains("To: altasweb@empresa-ejemplo.example", mail(1))
        Assert.Contains("Subject: Solicitud de Alta en la WEB", mail(1))
        For Each line In {"FARMACIANOMBRE;FARMACIA EJEMPLO PEREZ", "FARMACIANIF;B12345678", "FARMACIAPOBLACION;SABADELL",
                          "PROVINCIA;8", "NSERIE;12345678", "MAIL;farmacia@ejemplo.example", "MOVIL;612345678"}
            Assert.Contains(vbCrLf & line & vbCrLf, mail(1))
        Next
        Assert.Matches("\r\nPUERTA;\d+\.\d+\.\d+\.\d+\r\n", mail(1))
    End Sub

    <Fact>
    Sub RefusedAccountFallsBackToEnvio99()
        WithSerial("12345677", Sub() MailedFrom("envio99@empresa-ejemplo.example"))
    End Sub

    ' Both accounts refused: after the retries (30 s) the error is shown, not success.
    <Fact>
    Sub RefusedAccountsShowTheError()
        ' Four levels up from the test binaries lies the accounts file that the SMTP server reads
        ' at every AUTH, so emptying it refuses all logins without restarting that server.
        Dim accounts = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../stubs/smtp-accounts.txt")
        Dim kept = File.ReadAllText(accounts)
        File.WriteAllText(accounts, "")
        Try
            Dim form = Opened()
            Dim mail As String() = Nothing
            Dim shown = Solicitar(form, "farmacia@ejemplo.example", "612345678", mail)
            Assert.Single(shown)
            Assert.NotEqual("Solicitud realizada", shown(0))
            Assert.Empty(mail)
            form.Close()
        Finally
            File.WriteAllText(accounts, kept)
        End Try
    End Sub

    <Fact>
    Sub CerrarClosesTheWindow()
        Dim form = Opened()
        CType(Find(form, "Button2"), Button).PerformClick()
        Assert.True(form.IsDisposed)
    End Sub
End Class
