Imports Microsoft.Win32

Public Class RegistryTests

    ''' <summary>
    ''' Gives each test a fresh program key under HKEY_CURRENT_USER and returns its full path for
    ''' the cleanup and for the calls that take full paths.
    ''' </summary>
    Private Shared Function NewSoftware() As String
        Helper.SoftName = "RegTest" & Guid.NewGuid().ToString("N")
        Reg.RootKey = Reg.ERegRoot.eRegRoot_HKeyCurrentUser
        Return "SOFTWARE\Ixvonix Software\" & Helper.SoftName
    End Function

    <Fact>
    Public Sub SettingsRoundTrip()
        Dim preset As String = NewSoftware()
        Try
            ' With True, the path is taken relative to the program's own key.
            Reg.SetValue(True, "Options", "Theme", "Dark")
            Assert.Equal("Dark", Reg.GetValue(True, "Options", "Theme", "Light"))
            Assert.Equal("Light", Reg.GetValue(True, "Options", "Missing", "Light"))
            ' A missing value and a missing key both give back the default.
            Assert.Equal("Light", Reg.GetValue(True, "NoSuchKey", "Theme", "Light"))
            ' With False, the path is used as given from the root. The DWord kind makes the value
            ' read back as the Integer 7.
            Reg.SetValue(False, preset & "\Plain", "Count", 7, RegistryValueKind.DWord)
            Assert.Equal(7, Reg.GetValue(False, preset & "\Plain", "Count"))

            Assert.True(Reg.CreateKey(True, "Created"))
            Assert.True(Reg.KeyExists(True, "Created", Reg.ERegRoot.eRegRoot_HKeyCurrentUser))
            Reg.SetValueOtherKeys(True, "Created", "Size", "10")
            ' SetValueOtherKeys writes relative to the program key, while GetValueOtherKeys takes
            ' the full path and returns the default when the key is missing.
            Assert.Equal("10", Reg.GetValueOtherKeys(preset & "\Created", "Size", "0"))
            Assert.Equal("0", Reg.GetValueOtherKeys(preset & "\Missing", "Size", "0"))
            Reg.DeleteKey(True, "Created")
            Assert.False(Reg.KeyExists(True, "Created", Reg.ERegRoot.eRegRoot_HKeyCurrentUser))
            Assert.Equal("HKEY_CURRENT_USER", Reg.GetRegistryPath(Reg.ERegRoot.eRegRoot_HKeyCurrentUser))

            ' 0 is no defined hive, and CreateKey reports that by returning False rather than
            ' throwing.
            Reg.RootKey = CType(0, Reg.ERegRoot)
            Assert.False(Reg.CreateKey(True, "NoHive"))
        Finally
            Registry.CurrentUser.DeleteSubKeyTree(preset, False)
        End Try
    End Sub

    <Fact>
    Public Sub DeleteValueRemovesTheValueFromThePresetKey()
        Dim preset As String = NewSoftware()
        Try
            Reg.SetValue(True, "Options", "X", "1")
            Reg.SetValue(True, "Options", "Y", "2")
            ' Returns True when a value was removed and False once it is gone. The other value
            ' under the key stays.
            Assert.True(Reg.DeleteValue(True, "Options", "X", False))
            Assert.Equal("gone", Reg.GetValue(True, "Options", "X", "gone"))
            Assert.Equal("2", Reg.GetValue(True, "Options", "Y", "gone"))
            Assert.False(Reg.DeleteValue(True, "Options", "X", False))
        Finally
            Registry.CurrentUser.DeleteSubKeyTree(preset, False)
        End Try
    End Sub

    <Fact>
    Public Sub AssociateFileWritesTheExtensionAndHandlerKeys()
        ' A random extension avoids clashing with real associations, and the Finally block removes
        ' both the extension key and the handler key it points at.
        Dim extension As String = ".prf" & Guid.NewGuid().ToString("N").Substring(0, 6)
        Dim handle As String = Nothing
        Try
            Reg.AssociateFile(extension, "proofs", "")
            Using key As RegistryKey = Registry.ClassesRoot.OpenSubKey(extension)
                ' The extension's default value names the handler key, and that name ends with the
                ' extension.
                handle = key.GetValue("")
                Assert.EndsWith(extension, handle)
                Assert.Equal("application/proofs", key.GetValue("ContentType"))
            End Using
            Assert.Equal("proofs", Registry.ClassesRoot.OpenSubKey(handle).GetValue(""))
            Assert.EndsWith("Main.ico", Registry.ClassesRoot.OpenSubKey(handle & "\DefaultIcon").GetValue(""))
            ' The open command quotes the program path and passes the file as "%1".
            Assert.EndsWith(".exe"" ""%1""", Registry.ClassesRoot.OpenSubKey(handle & "\shell\open\command").GetValue(""))
        Finally
            Registry.ClassesRoot.DeleteSubKeyTree(extension, False)
            If handle IsNot Nothing Then Registry.ClassesRoot.DeleteSubKeyTree(handle, False)
        End Try
    End Sub

    <Fact>
    Public Sub ListsSubkeysAndValueNamesThatSetValueWrote()
        Dim preset As String = NewSoftware()
        Try
            Reg.SetValue(True, "Lists\One", "Alpha", "1")
            Reg.SetValue(True, "Lists\Two", "Beta", "2")
            Reg.SetValue(True, "Lists", "Gamma", "3")
            Reg.SetValue(True, "Lists", "Delta", 4, RegistryValueKind.DWord)

            Dim keys As String() = Nothing
            Assert.Equal(2, Reg.GetAllSubKeys(preset & "\Lists", keys))
            ' Names come back lower-cased after an empty first slot, and the count does not
            ' include that slot.
            Assert.Equal({Nothing, "one", "two"}, keys)

            ' Mono writes a key's values to its file up to three seconds after they change.
            Dim names As ArrayList = Nothing
            ' Polls every 200 ms for up to 10 seconds until both value names are visible.
            Dim until As Date = Date.Now.AddSeconds(10)
            Do
                names = Reg.GetAllValueNames(preset & "\Lists")
                If names.Count = 2 OrElse Date.Now > until Then Exit Do
                Threading.Thread.Sleep(200)
            Loop
            ' The order of value names is not fixed, so they are sorted before comparing.
            Assert.Equal(New Object() {"Delta", "Gamma"}, names.ToArray().OrderBy(Function(n) n).ToArray())

            ' A missing key gives 0, resets keys to Nothing, and returns an empty list rather than
            ' Nothing.
            Assert.Equal(0, Reg.GetAllSubKeys(preset & "\Missing", keys))
            Assert.Null(keys)
            Assert.Empty(Reg.GetAllValueNames(preset & "\Missing"))
        Finally
            Registry.CurrentUser.DeleteSubKeyTree(preset, False)
        End Try
    End Sub
End Class
