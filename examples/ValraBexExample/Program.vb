' Plays the host of ValraBex: answers its dialogs and uses its settings, INI, registry and window calls.
Module Program

    ''' <summary>
    ''' Answers ValraBex's requests on Helper.Connection. Only the "mymess" request is handled: it
    ''' prints the setup MyMes filled in and then chooses a button.
    ''' </summary>
    Sub OnConnection(ByVal HpId As Helper.Messkeys, ByVal ID As Helper.ConnectionTypes, ByVal SIData1 As Object, ByVal SIData2 As Object, ByVal SIData3 As Object, ByVal SIData1Plus As String, ByVal SIData2Plus As String, ByVal SIData3Plus As String, ByVal PlainText As String, ByRef AddData As Object, ByRef AddData2 As Object)
        If PlainText <> "mymess" Then Return
        With SoftFunctions.MyMessSetup
            Console.WriteLine("Message '{0}': {1} / {2} (width {3})", .Title, .Kom1, .Kom2, .DialogWidth)
        End With
        ' Chooses the button at place 1 of the button set. The choice lands in
        ' MyMessSetup.Response, which Main prints once MyMes has returned.
        SoftFunctions.SetResponseType(1)
    End Sub

    Sub Main()
        Helper.SoftName = "ValraBexExample"
        WorldLocalization.SetSoftwareCulture("English")
        Console.WriteLine("Culture: {0}, font: {1}", Options.SoftCulture.Name, Options.SoftFont.Name)

        ' The handler must be attached before MyMes raises its request, or nothing chooses a
        ' button.
        AddHandler Helper.Connection, AddressOf OnConnection
        SoftFunctions.MyMes(Helper.Messkeys.FileManager, 81, 80, 0, 1, SoftFunctions.MyMsgIcons.icon_Question, SoftFunctions.MyMessageButtonsType.Yes_No, 0)
        Console.WriteLine("Answer: {0}", SoftFunctions.MyMessSetup.Response)

        Ini.InitCustom(IO.Path.Combine(IO.Path.GetTempPath(), "ValraBexExample.ini"))
        Ini.SaveStrVal("Player", "Volume", "80")
        Console.WriteLine("INI Player/Volume: {0}", Ini.GetStrValue("Player", "Volume"))

        Reg.SetValue(True, "Options\Colors", "Main", "Blue")
        Reg.SetValue(True, "Options\Sizes", "Main", "Large")
        Console.WriteLine("Registry Options\Colors\Main: {0}", Reg.GetValue(True, "Options\Colors", "Main", "none"))
        ' GetAllSubKeys takes a path counted from the hive root, so the root is set first. The
        ' path is where the two SetValue calls with True wrote their subkeys.
        Reg.RootKey = Reg.ERegRoot.eRegRoot_HKeyCurrentUser
        Dim keys As String() = Nothing
        Dim count As Integer = Reg.GetAllSubKeys("SOFTWARE\Ixvonix Software\ValraBexExample\Options", keys)
        ' keys comes back with an empty first slot, so Skip(1) leaves only the subkey names. The
        ' count does not include that slot.
        Console.WriteLine("Subkeys of Options: {0}: {1}", count, String.Join(", ", keys.Skip(1)))

        Using form As New Form
            SoftInterface.WinFull(form)
            ' Pumps window messages for about one second (50 x 20 ms) so the full-screen resize
            ' has been applied before Bounds is read.
            For i As Integer = 1 To 50
                Application.DoEvents()
                Threading.Thread.Sleep(20)
            Next
            Console.WriteLine("Full screen form: {0} on screen {1}", form.Bounds, Screen.PrimaryScreen.Bounds)
        End Using
    End Sub
End Module
