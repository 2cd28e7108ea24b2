' Gathers pharmacy details from a SQL Server database and the local network, lets the user confirm
' an email address and mobile number, and mails the collected data as a sign-up request. On load,
' the province table is built first, then BuscarDatos fills the shared datos dictionary from a
' parameter query, a serial number and a gateway address. BuscarDatos closes the form if required
' fields are blank. Button1 validates input, adds MAIL and MOVIL to datos, and sends every entry
' as "KEY;VALUE" lines. Before each send a working sender account is picked by trial sends.
Imports System.Text
Imports System.Data.SqlClient

Public Class Main
    ''' <summary>
    ''' If the registry value is missing, the string is Nothing, so the first Open fails rather
    ''' than this line.
    ''' </summary>
    Dim _CADENA_CONEXION_FARMATIC As String = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\Consoft\Farmatic\Settings\LastLogin\", "ConnectionStringADO", Nothing)
    ''' <summary>
    ''' Keys are upper-cased parameter names (FARMACIANOMBRE, FARMACIANIF, FARMACIAPOBLACION,
    ''' PROVINCIA) plus NSERIE, PUERTA, MAIL and MOVIL; everything in it is mailed by Enviartexto.
    ''' </summary>
    Dim datos As New Dictionary(Of String, String)           'Diccionario con los datos a sacar por el tag principal
    ''' <summary>
    ''' Filled once by Cargarprovincias with codes 1 to 52; BuscarDatos turns the numeric PROVINCIA
    ''' parameter into a name through it.
    ''' </summary>
    Dim provincias As New Dictionary(Of Integer, String)
    ''' <summary>
    ''' Shared, so every instance of the form sees the account last chosen by esperarSmtpOk; it is
    ''' "" when no account passed a test send.
    ''' </summary>
    Private Shared cuentaMailEnvio As String = ""           'cuenta activa para envio

    Private Sub Main_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        RichTextBox1.Text = TextoLopd()
        ' Provinces must be loaded before BuscarDatos, which reads them to fill Label10.
        Call Cargarprovincias()
        Call BuscarDatos()
    End Sub

    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles Button1.Click
        If ComprobarMail(Trim(TextBox1.Text)) Then
            ' The indexer, not Add, is used so a second click overwrites MAIL instead of throwing
            ' on the existing key.
            datos("MAIL") = Trim(TextBox1.Text)
            ' ComprobarMovil shows its own error message, so nothing more is done here when it
            ' fails.
            If ComprobarMovil() Then
                datos("MOVIL") = Trim(TextBox2.Text)
                Call Enviartexto()
            End If
        Else
            MsgBox("Formato de  email, mal escrito")
        End If
    End Sub

    Private Sub Button2_Click(sender As System.Object, e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Builds the code-to-name map in one Do loop over ids 1 to 52. Each name is stored upper-cased
    ''' with its accents kept, unlike SinAcentos. A second call on the same form would throw on the
    ''' duplicate keys.
    ''' </summary>
    Private Sub Cargarprovincias()
        Dim id As Integer = 1
        Dim nombre As String

        Do
            nombre = ""
            Select Case id
                Case 1
                    nombre = "Araba/Álava"
                Case 2
                    nombre = "Albacete"
                Case 3
                    nombre = "Alicante/Alacant"
                Case 4
                    nombre = "Almería"
                Case 5
                    nombre = "Ávila"
                Case 6
                    nombre = "Badajoz"
                Case 7
                    nombre = "Balears (Illes)"
                Case 8
                    nombre = "Barcelona"
                Case 9
                    nombre = "Burgos"
                Case 10
                    nombre = "Cáceres"
                Case 11
                    nombre = "Cádiz"
                Case 12
                    nombre = "Castellón/Castelló"
                Case 13
                    nombre = "Ciudad Real"
                Case 14
                    nombre = "Córdoba"
                Case 15
                    nombre = "Coruña (A)"
                Case 16
                    nombre = "Cuenca"
                Case 17
                    nombre = "Girona"
                Case 18
                    nombre = "Granada"
                Case 19
                    nombre = "Guadalajara"
                Case 20
                    nombre = "Gipuzkoa"
                Case 21
                    nombre = "Huelva"
                Case 22
                    nombre = "Huesca"
                Case 23
                    nombre = "Jaén"
                Case 24
                    nombre = "León"
                Case 25
                    nombre = "Lleida"
                Case 26
                    nombre = "Rioja (La)"
                Case 27
                    nombre = "Lugo"
                Case 28
                    nombre = "Madrid"
                Case 29
                    nombre = "Málaga"
                Case 30
                    nombre = "Murcia"
                Case 31
                    nombre = "Navarra"
                Case 32
                    nombre = "Ourense"
                Case 33
                    nombre = "Asturias"
                Case 34
                    nombre = "Palencia"
                Case 35
                    nombre = "Palmas (Las)"
                Case 36
                    nombre = "Pontevedra"
                Case 37
                    nombre = "Salamanca"
                Case 38
                    nombre = "Santa Cruz de Tenerife"
                Case 39
                    nombre = "Cantabria"
                Case 40
                    nombre = "Segovia"
                Case 41
                    nombre = "Sevilla"
                Case 42
                    nombre = "Soria"
                Case 43
                    nombre = "Tarragona"
                Case 44
                    nombre = "Teruel"
                Case 45
                    nombre = "Toledo"
                Case 46
                    nombre = "Valencia/València"
                Case 47
                    nombre = "Valladolid"
                Case 48
                    nombre = "Bizkaia"
                Case 49
                    nombre = "Zamora"
                Case 50
                    nombre = "Zaragoza"
                Case 51
                    nombre = "Ceuta"
                Case 52
                    nombre = "Melilla"
            End Select
            ' Every id in the range has a case, so no empty name is stored.
            provincias.Add(id, nombre.ToUpper())
            id += 1
        Loop While id <= 52

    End Sub
    Private Sub BuscarDatos()
        ' Clearing first matters because the helpers below use Add, which throws on keys that
        ' already exist.
        datos.Clear()
        Call DatosFarmatic()
        ' Serie must run before PuertaEnlace's callers need NSERIE, and DatosFarmatic before
        ' PuertaEnlace, which reads PROVINCIA.
        Call Serie()
        Call PuertaEnlace()
        ' Each lookup but PROVINCIA's throws KeyNotFoundException if its parameter row was missing
        ' from the query. That happens before the blank checks below.
        Label6.Text = datos("FARMACIANOMBRE")
        Label7.Text = datos("FARMACIAPOBLACION")
        Label8.Text = datos("NSERIE")
        Label9.Text = datos("FARMACIANIF")
        ' Provinces are keyed by Integer but PROVINCIA is text, so it goes through Val: "8" or "08"
        ' gives 8 and then "BARCELONA". A PROVINCIA that is missing, blank, not numeric or outside
        ' 1–52 leaves the province blank, and the checks below report it.
        Dim provincia As String = ""
        Label10.Text = If(datos.TryGetValue("PROVINCIA", provincia) AndAlso provincias.ContainsKey(Val(provincia)), provincias(Val(provincia)), "")
        'Comprobar si algun dato importante está en blanco:
        Dim mensaje As String = ""
        If datos("FARMACIANOMBRE").Trim() = "" Then
            mensaje = mensaje & "El nombre de la farmacia no está indicado, configúrelo en Parámetros -> datos Farmacia" & vbNewLine
        End If
        If datos("FARMACIAPOBLACION").Trim() = "" Then
            mensaje = mensaje & "La población no está indicada, configúrela en Parámetros -> datos Farmacia" & vbNewLine
        End If
        If Label10.Text = "" Then
            mensaje = mensaje & "La provincia no está indicada, configúrela en Parámetros -> Bot Plus" & vbNewLine
        End If
        ' A serial equal to this fixed value is reported as wrong. The 99999999 fallback from
        ' Serie passes this check.
        If datos("NSERIE").Trim() = "80806352" Then
            mensaje = mensaje & "El nº de serie no es correcto" & vbNewLine
        End If
        If datos("FARMACIANIF").Trim() = "" Then
            mensaje = mensaje & "El NIF no está indicado, configúrelo en Parámetros -> datos Farmacia" & vbNewLine
        End If

        ' Any problem disables sending and closes the form while it is still loading, so the user
        ' never reaches Button1.
        If mensaje.Trim() <> "" Then
            Button1.Enabled = False
            mensaje = mensaje & vbNewLine & "Corrija los errores y vuelva a realizar la solicitud"
            MsgBox(mensaje)
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Loads the name, NIF and town from one parameter group and the province from another in a
    ''' single UNION query. Each row becomes a datos entry whose key and value are trimmed and
    ''' upper-cased.
    ''' </summary>
    Private Sub DatosFarmatic()
        'Selección de datos de FARMATIC
        Dim queryString As String = "Select    IdParametro,Valor
                                FROM    Parametro
                               WHERE    IdEntorno = 'Datos Farmacia' 
                                        AND IdParametro IN ('FarmaciaNombre','FarmaciaNif','FarmaciaPoblacion')
                        UNION

                              SELECT    IdParametro,Valor
                                FROM    Parametro
                               WHERE    IdEntorno = 'Bot Plus' 
                                       AND   (idParametro = 'Provincia')"
        'Ejecuto la query
        Dim dt As DataTable = ejecutarComand(queryString)
        For Each row As DataRow In dt.Rows
            Dim idparam As String = Trim(row("IdParametro").ToString.ToUpper)
            Dim valor As String = Trim(row("Valor").ToString.ToUpper)
            ' Add throws ArgumentException if two rows give the same upper-cased key, and
            ' ejecutarComand does not catch query errors, so both reach Load.
            datos.Add(idparam, SinAcentos(valor))
        Next
    End Sub
    ''' <summary>
    ''' Upper-cases, then replaces only the five acute vowels: "cádiz" gives "CADIZ". Ñ and Ü are
    ''' left as they are.
    ''' </summary>
    Private Function SinAcentos(origen As String) As String
        Dim result As String = origen.ToUpper.Replace("Á", "A")
        result = result.Replace("É", "E")
        result = result.Replace("Í", "I")
        result = result.Replace("Ó", "O")
        result = result.Replace("Ú", "U")
        Return result
    End Function
    ''' <summary>
    ''' Reads the serial from the registry of the machine running SQL Server through xp_regread,
    ''' trying the 32-bit path first and then the Wow6432Node path. ISNULL makes a missing value
    ''' come back as 0.
    ''' </summary>
    Private Sub Serie()
        'Selección de datos de FARMATIC
        Dim nserieReg As Integer = 0
        Dim queryString As String = ""
        'buscamos primero en 32 bits y si no encontramos en 64:
        queryString = "DECLARE @Valor char(255)
                     EXECUTE master.dbo.xp_regread 'HKEY_LOCAL_MACHINE','Software\Consoft\Farmatic\1.0\','Serial',@Valor OUTPUT
                     SELECT ISNULL(@Valor,0)"
        ' The returned text must convert to Integer. If it does not, ejecutarScalar catches the
        ' error, shows a message and returns 0, which leads to the next path or the fallback.
        nserieReg = ejecutarScalar(queryString)
        If nserieReg = 0 Then
            queryString = "DECLARE @Valor char(255)
                 EXECUTE master.dbo.xp_regread 'HKEY_LOCAL_MACHINE','Software\Wow6432Node\Consoft\FARMATIC\1.0\','Serial',@Valor OUTPUT
                 SELECT ISNULL(@Valor,0)"
            nserieReg = ejecutarScalar(queryString)
        End If
        If nserieReg = 0 Then
            ' Used when both registry reads give 0. Its last digit, 9, then picks the sender
            ' account in cuentaParaEnviar.
            nserieReg = 99999999
        End If
        Dim nserie As String = nserieReg.ToString
        datos.Add("NSERIE", nserie)
    End Sub
    ''' <summary>
    ''' Picks one IPv4 gateway and stores it as PUERTA, "" when no adapter has one. The default is
    ''' the first adapter's gateway in GetAllNetworkInterfaces order.
    ''' </summary>
    Private Sub PuertaEnlace()
        'sacamos datos por prioridad del adaptador de red
        Dim ConjuntoGateways As New ArrayList
        Dim gatewayMasRapido As String = ""
        Dim nics As System.Net.NetworkInformation.NetworkInterface() = System.Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces()
        For Each nic As System.Net.NetworkInformation.NetworkInterface In nics
            Dim ips = nic.GetIPProperties()
            'si no hay gateway nos lo saltamos (wifi sin conexion)
            For Each gateway As System.Net.NetworkInformation.GatewayIPAddressInformation In ips.GatewayAddresses
                Dim dato As String = gateway.Address.ToString
                'Nos quitamos las IPV6
                If Not dato.Contains(":") Then
                    'anyadimos la primera ipv4 de cada adaptador
                    ConjuntoGateways.Add(dato)
                    ' Leaves only the inner loop, so each adapter gives at most one gateway, the
                    ' first one without a colon.
                    Exit For
                End If
            Next
        Next
        'buscaral que más coincida    
        If ConjuntoGateways.Count > 0 Then gatewayMasRapido = ConjuntoGateways(0)
        For Each gw In ConjuntoGateways
            ' The match is on the exact text of PROVINCIA, so "15" selects the network-10 search
            ' but "015" does not.
            Select Case If(datos.ContainsKey("PROVINCIA"), datos("PROVINCIA"), "")
                'si es coruña, lugo, pontevedra u ourense buscamos la red 10
                Case "15", "27", "32", "36"
                    If Mid(gw, 1, 2) = "10" Then
                        gatewayMasRapido = gw
                        Exit For
                    End If
                Case Else
            End Select
        Next
        datos.Add("PUERTA", gatewayMasRapido)
    End Sub
    'COMPROBACIONES DE ENTRADA DE DATOS EN TÉLEFONOS Y MAIL
    Private Function ComprobarMail(eMail As String)
        Return System.Text.RegularExpressions.Regex.IsMatch(eMail, "^([\w-]+\.)*?[\w-]+@[\w-]+\.([\w-]+\.)*?[\w]+$")
    End Function
    Private Function ComprobarMovil()
        Dim correcto As Boolean = True
        ' The trimmed number must be 9 characters starting with 6: "612345678" passes, "712345678"
        ' or "61234567" fail. Mid returns "" on empty text, so blank input fails without error.
        If TextBox2.Text.Trim.Length <> 9 Or Mid(TextBox2.Text.Trim, 1, 1) <> "6" Then 'TELEFONOS
            MsgBox("Teléfono mal escrito")
            correcto = False
        End If
        ComprobarMovil = correcto
    End Function
    'TEXTO BASE
    Private Function TextoLopd()
        ' Fixed notice shown read-only in RichTextBox1 on load; it is not part of the mailed data.
        Dim texto As String = "PROTECCIÓN DE DATOS: De conformidad con lo dispuesto en el Reglamento (UE) 2016/679 de 27 de abril de 2016 (GDPR), "
        texto += "le informamos que  los  datos personales y  dirección  de correo electrónico, recabados del propio interesado o de fuentes públicas, "
        texto += "serán tratados bajo la responsabilidad de Empresa Ejemplo, S.L. para el envío de comunicaciones sobre nuestros "
        texto += "productos y servicios y se conservarán mientras exista un interés mutuo para ello. Los datos no serán comunicados a terceros, "
        texto += "salvo obligación legal. Le informamos que puede ejercer los derechos de acceso, rectificación, portabilidad y supresión de sus "
        texto += "datos y los de limitación y oposición a su tratamiento dirigiéndose a C/ Ejemplo, 1 00000 Ciudad Ejemplo (PROVINCIA EJEMPLO). "
        texto += "Email: info@empresa-ejemplo.example. Si considera que el tratamiento no se ajusta a la normativa vigente, "
        texto += "podrá presentar una reclamación ante la autoridad de control en www.agpd.es. "
        texto += " " +
                 "Datos de contacto del DPO: C/ Ejemplo, 2 - dpo@dpo-ejemplo.example" + vbNewLine
        texto += "PUBLICIDAD: En cumplimiento de lo previsto en el artículo 21 de la Ley 34/2002 de Servicios de la Sociedad de la Información "
        texto += "y Comercio Electrónico (LSSICE), puede modificar sus preferencias de comunicación en su perfil de www.empresa-ejemplo.example. "
        TextoLopd = texto
    End Function
    'ENVIO DE DATOS
    Private Sub Enviartexto()
        Dim texto As String = ""
        ' Lines follow the dictionary's enumeration order, one "KEY;VALUE" per entry, for example
        ' "NSERIE;12345678".
        For Each dato As KeyValuePair(Of String, String) In datos
            texto = texto & dato.Key & ";" & dato.Value & vbNewLine
        Next
        enviarCorreo(texto)
    End Sub
    Private Sub enviarCorreo(texto As String)
        Dim sujeto As String = "Solicitud de Alta en la WEB"
        ' Blocks until an account passes a test send or the retries run out; cuentaMailEnvio is
        ' then the login and the From address.
        esperarSmtpOk() 'para que no envie mas mails de lo permitido
        Dim login As String = cuentaMailEnvio
        Dim host As String = "smtp.1and1.es"
        Dim pass As String = "<SMTP_PASSWORD>"
        Dim port As UShort = 465
        Dim sslType As vmimeNET.Smtp.eSecurity = vmimeNET.Smtp.eSecurity.SSL
        Dim EmailTo = "altasweb@empresa-ejemplo.example"
        Dim Fantasia = "Solicitud Alta WEB"
        Dim EmailFrom As String = Fantasia & "<" & login & ">"
        Try
            ' The outer Try catches failures building the message and the inner one catches
            ' connection, login and send failures. Both only show the message, so datos is kept
            ' for another click.
            Using builder = New vmimeNET.EmailBuilder(EmailFrom, sujeto)
                builder.AddTo(EmailTo)
                builder.SetPlainText(texto)
                ' add specific header fields
                builder.SetHeaderField(vmimeNET.EmailBuilder.eHeaderField.ReplyTo, "Empresa Ejemplo")
                Try
                    Using smtp = New vmimeNET.Smtp(host, port, sslType, True)
                        smtp.SetAuthData(login, pass)
                        smtp.Send(builder)
                    End Using
                    ' Reached only when Send returns without throwing.
                    MsgBox("Solicitud realizada")
                Catch ex As Exception
                    MsgBox(ex.Message)
                End Try
            End Using
        Catch exa As Exception
            MsgBox(exa.Message)
        End Try
    End Sub
    'ESPERA POR CUENTA CORRECTA
    Private Sub esperarSmtpOk()
        Dim cuentas As Integer = 0
        ' One round makes up to two real test sends, so the worst case is eight sends plus 30
        ' seconds of sleep.
        cuentaMailEnvio = cuentaParaEnviar()
        ' This retries every 10 seconds on the UI thread, at most 3 times, while both the serial's
        ' account and the fallback account fail their test send; then the account stays "".
        While cuentaMailEnvio = "" And cuentas < 3
            cuentas += 1
            Threading.Thread.Sleep(10000)
            cuentaMailEnvio = cuentaParaEnviar()
        End While
    End Sub
    'CÁLCULO DE CUENTAS DE ENVIO
    Private Function cuentaParaEnviar()
        ' The last character of NSERIE selects the account: serial 12345678 tries the account
        ' ending in 8. If that test send fails, the fixed fallback account is tried.
        Dim terminacion As String = Microsoft.VisualBasic.Right(datos("NSERIE"), 1)
        Dim cuentaMain As String = "envio99@empresa-ejemplo.example"
        Dim cuenta As String = "envio" & terminacion & "@empresa-ejemplo.example"
        Dim resultado As String = ""
        If testSmtp(cuenta) Then
            resultado = cuenta
        Else
            If testSmtp(cuentaMain) Then
                resultado = cuentaMain
            End If
        End If
        cuentaParaEnviar = resultado
    End Function

    ''' <summary>
    ''' Counts an account as usable only if a real message is sent with it. Any exception, whether
    ''' from building or sending, leaves the result False.
    ''' </summary>
    Private Function testSmtp(cuenta As String)
        Dim login As String = cuenta
        Dim host As String = "smtp.1and1.es"
        Dim pass As String = "<SMTP_PASSWORD>"
        Dim port As UShort = 465
        Dim sslType As vmimeNET.Smtp.eSecurity = vmimeNET.Smtp.eSecurity.SSL
        Dim EmailTo = "testSmtp@empresa-ejemplo.example"
        Dim Fantasia = "TEST"
        Dim EmailFrom As String = Fantasia & "<" & login & ">"
        Dim resultado As Boolean = False
        Try
            Using builder = New vmimeNET.EmailBuilder(EmailFrom, "Prueba")
                builder.AddTo(EmailTo)
                ' A single space is used as the body.
                builder.SetPlainText(" ")
                ' add specific header fields
                builder.SetHeaderField(vmimeNET.EmailBuilder.eHeaderField.ReplyTo, "Empresa Ejemplo")
                Try
                    Using smtp = New vmimeNET.Smtp(host, port, sslType, True)
                        smtp.SetAuthData(login, pass)
                        smtp.Send(builder)
                    End Using
                    resultado = True
                Catch exa As Exception
                    resultado = False
                End Try
            End Using
        Catch ex As Exception
            'el servidor de cuenta está caido
        End Try
        testSmtp = resultado
    End Function

    ' EJECUTAR QUERY
    Public Function ejecutarComand(query As String)
        ' Lets pending window messages run before the blocking query, since everything here runs
        ' on the UI thread.
        Application.DoEvents()
        Dim tabla As New DataTable
        Dim conector As New SqlConnection(_CADENA_CONEXION_FARMATIC)
        Using conector
            Dim command As New SqlCommand(query, conector)
            ' The timeout is in seconds, so a query may block the form for up to an hour.
            command.CommandTimeout = 3600
            conector.Open()
            Using dreader As SqlDataReader = command.ExecuteReader
                tabla.Load(dreader)
            End Using
            conector.Close()
        End Using
        ' Exceptions from Open or the query are not caught here and reach the caller.
        ejecutarComand = tabla
    End Function
    'EJECUTAR SCALARY DEVOLVER
    Public Function ejecutarScalar(query As String)
        Application.DoEvents()
        Dim registros As Integer = 0
        Try
            Using conector As New SqlConnection
                Dim command As New SqlCommand(query, conector)
                command.CommandTimeout = 3600
                conector.ConnectionString = _CADENA_CONEXION_FARMATIC
                conector.Open()
                ' Implicit conversion of the scalar to Integer. A null result gives 0, and a
                ' non-numeric one throws into the Catch below.
                registros = command.ExecuteScalar
                conector.Close()
            End Using
        Catch ex As Exception
            MessageBox.Show("error ejecutando Scalar")
        End Try
        ' Returns 0 on any failure, the same value as a missing registry entry in Serie.
        ejecutarScalar = registros
    End Function
    'ESCRITURA DE LOG
    Public Sub EscribirLog(dato As String)
        Dim log As String = "SolicitarAlta.log"
        Dim mensaje As String = Date.Now.ToString("dd/MM/yyyy HH:mm:ss") & ";" & dato
        ' The relative file name resolves against the current directory. True appends, and
        ' Encoding.Default is the system's ANSI code page.
        Dim sw As New System.IO.StreamWriter(log, True, Encoding.Default)
        sw.WriteLine(mensaje)
        sw.Close()
    End Sub

End Class
