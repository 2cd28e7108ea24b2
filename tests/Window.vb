' Drives Main as a user would, with the stand-ins of stubs/run.sh running.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Module Window
    ReadOnly MailFolder As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../stubs/mail")

    ' Runs an action, closing each message box it shows; returns their texts.
    Function Messages(action As Action) As List(Of String)
        Dim texts As New List(Of String)
        Using timer As New Timer With {.Interval = 100}
            AddHandler timer.Tick, Sub()
                                       For Each box In Application.OpenForms.OfType(Of Form).Where(Function(f) Not TypeOf f Is AltaWeb.Main).ToList()
                                           texts.Add(box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(box))
                                           box.Close()
                                       Next
                                   End Sub
            timer.Start()
            action()
        End Using
        Return texts
    End Function

    ' Makes and shows Main as the program does, closing any message its Load shows.
    Function Opened() As AltaWeb.Main
        Dim form As New AltaWeb.Main()
        Messages(AddressOf form.Show)
        Return form
    End Function

    Function Find(form As Form, name As String) As Control
        Return form.Controls.Find(name, True)(0)
    End Function

    ' Types the e-mail and the mobile, presses Solicitar; returns the messages shown and the mail
    ' that the SMTP stand-in received meanwhile, oldest first.
    Function Solicitar(form As Form, email As String, movil As String, ByRef mail As String()) As List(Of String)
        Dim before = Directory.GetFiles(MailFolder)
        Find(form, "TextBox1").Text = email
        Find(form, "TextBox2").Text = movil
        Dim shown = Messages(AddressOf CType(Find(form, "Button1"), Button).PerformClick)
        mail = Directory.GetFiles(MailFolder).Except(before).OrderBy(Function(f) f).Select(AddressOf File.ReadAllText).ToArray()
        Return shown
    End Function

    ' Runs a test with another serial in the registry (Nothing: none), then puts back the sample's.
    Sub WithSerial(serial As String, test As Action)
        Using key = Microsoft.Win32.Registry.LocalMachine.CreateSubKey("Software\Consoft\Farmatic\1.0")
            Try
                If serial Is Nothing Then key.DeleteValue("Serial") Else key.SetValue("Serial", serial)
                key.Flush()
                test()
            Finally
                key.SetValue("Serial", "12345678")
                key.Flush()
            End Try
        End Using
    End Sub
End Module
