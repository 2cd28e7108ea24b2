''' <summary>
''' Each test builds AltaWeb.Main against the SQL and SMTP servers in stubs, closing any message
''' boxes through Messages and collecting their texts. Together they cover the log file, the
''' pharmacy data shown on load, the default serial, a request blocked by missing data, and the zero
''' returned by a failed scalar query.
''' </summary>
Public Class MainTests
    <Fact>
    Sub EscribirLogAppendsDatedLines()
        ' Deleting the log first lets the test count exactly the two lines it writes, because
        ' lines are expected to be appended.
        File.Delete("SolicitarAlta.log")
        Dim form As New AltaWeb.Main()
        form.EscribirLog("uno")
        form.EscribirLog("dos")
        Dim lines = File.ReadAllLines("SolicitarAlta.log")
        Assert.Equal(2, lines.Length)
        ' Each line is expected to be a dd/MM/yyyy HH:mm:ss-shaped timestamp, a semicolon, then
        ' the text.
        Assert.Matches("^\d\d/\d\d/\d{4} \d\d:\d\d:\d\d;uno$", lines(0))
        Assert.EndsWith(";dos", lines(1))
    End Sub

    <Fact>
    Sub StartShowsThePharmacyData()
        Dim form As New AltaWeb.Main()
        Assert.Empty(Messages(AddressOf form.Show))
        Assert.StartsWith("PROTECCIÓN DE DATOS", Find(form, "RichTextBox1").Text)
        Assert.Equal({"FARMACIA EJEMPLO PEREZ", "SABADELL", "12345678", "B12345678", "BARCELONA"},
                     {"Label6", "Label7", "Label8", "Label9", "Label10"}.Select(Function(n) Find(form, n).Text))
        form.Close()
    End Sub

    <Fact>
    Sub WithoutSerialTheDefaultIsShown()
        WithSerial(Nothing, Sub()
                                Dim form = Opened()
                                Assert.Equal("99999999", Find(form, "Label8").Text)
                                form.Close()
                            End Sub)
    End Sub

    <Fact>
    Sub BlankNifAndMissingProvinceBlockTheRequest()
        Dim form As New AltaWeb.Main()
        Dim solicitar = Find(form, "Button1")
        ' These edits go to the in-memory database that the SQL server in stubs keeps for its
        ' whole run and shares with every test, so the Finally block must put both rows back.
        form.ejecutarComand("UPDATE Parametro SET Valor = '' WHERE IdParametro = 'FarmaciaNif'")
        form.ejecutarComand("DELETE FROM Parametro WHERE IdParametro = 'Provincia'")
        Try
            Dim shown = Messages(AddressOf form.Show)
            Assert.Single(shown)
            Assert.StartsWith("La provincia no está indicada", shown(0))
            Assert.Contains(vbNewLine & "El NIF no está indicado", shown(0))
            Assert.False(solicitar.Enabled)
            ' Load is expected to show one message joining both problems, disable Solicitar and
            ' then dispose the form.
            Assert.True(form.IsDisposed)
        Finally
            form.ejecutarComand("UPDATE Parametro SET Valor = 'B12345678' WHERE IdParametro = 'FarmaciaNif'")
            form.ejecutarComand("INSERT INTO Parametro VALUES ('Bot Plus', 'Provincia', '8')")
        End Try
    End Sub

    <Fact>
    Sub FailedScalarGivesZero()
        Dim form As New AltaWeb.Main()
        Dim result As Integer = -1
        Assert.Equal({"error ejecutando Scalar"}, Messages(Sub() result = form.ejecutarScalar("SELECT Valor FROM NoExiste")))
        Assert.Equal(0, result)
    End Sub
End Class
