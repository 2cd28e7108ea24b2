Public Class SolicitarTests
    <Fact>
    Sub BadEmailOrMobileSendsNothing()
        Dim form = Opened()
        Dim mail As String() = Nothing
        Assert.Equal({"Formato de  email, mal escrito"}, Solicitar(form, "farmacia.ejemplo.example", "612345678", mail))
        Assert.Empty(mail)
        Assert.Equal({"Teléfono mal escrito"}, Solicitar(form, "farmacia@ejemplo.example", "712345678", mail))
        Assert.Empty(mail)
        form.Close()
    End Sub

    <Fact>
    Sub RequestIsMailedFromTheSerialsAccount()
        Dim form = Opened()
        Dim mail As String() = Nothing
        Assert.Equal({"Solicitud realizada"}, Solicitar(form, "farmacia@ejemplo.example", "612345678", mail))
        Assert.Equal(2, mail.Length)
        Assert.Contains("From: TEST <envio8@empresa-ejemplo.example>", mail(0))
        Assert.Contains("To: testSmtp@empresa-ejemplo.example", mail(0))
        Assert.Contains("From: Solicitud Alta WEB <envio8@empresa-ejemplo.example>", mail(1))
        Assert.Contains("To: altasweb@empresa-ejemplo.example", mail(1))
        Assert.Contains("Subject: Solicitud de Alta en la WEB", mail(1))
        For Each line In {"FARMACIANOMBRE;FARMACIA EJEMPLO PEREZ", "FARMACIANIF;B12345678", "FARMACIAPOBLACION;SABADELL",
                          "PROVINCIA;8", "NSERIE;12345678", "MAIL;farmacia@ejemplo.example", "MOVIL;612345678"}
            Assert.Contains(vbCrLf & line & vbCrLf, mail(1))
        Next
        Assert.Matches("\r\nPUERTA;\d+\.\d+\.\d+\.\d+\r\n", mail(1))
        form.Close()
    End Sub

    <Fact>
    Sub RefusedAccountFallsBackToEnvio99()
        WithSerial("12345677", Sub()
                                   Dim form = Opened()
                                   Dim mail As String() = Nothing
                                   Assert.Equal({"Solicitud realizada"}, Solicitar(form, "farmacia@ejemplo.example", "612345678", mail))
                                   Assert.Equal(2, mail.Length)
                                   Assert.Contains("From: TEST <envio99@empresa-ejemplo.example>", mail(0))
                                   Assert.Contains("From: Solicitud Alta WEB <envio99@empresa-ejemplo.example>", mail(1))
                                   form.Close()
                               End Sub)
    End Sub

    <Fact>
    Sub CerrarClosesTheWindow()
        Dim form = Opened()
        CType(Find(form, "Button2"), Button).PerformClick()
        Assert.True(form.IsDisposed)
    End Sub
End Class
