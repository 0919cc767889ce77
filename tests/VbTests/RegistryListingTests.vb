Imports Microsoft.Win32

Public Class RegistryListingTests

    <Fact>
    Public Sub ListsSubkeysAndValueNamesThatSetValueWrote()
        Helper.SoftName = "ListingTest" & Guid.NewGuid().ToString("N")
        Dim preset As String = "SOFTWARE\Ixvonix Software\" & Helper.SoftName
        Try
            Reg.SetValue(True, "Lists\One", "Alpha", "1")
            Reg.SetValue(True, "Lists\Two", "Beta", "2")
            Reg.SetValue(True, "Lists", "Gamma", "3")
            Reg.SetValue(True, "Lists", "Delta", 4, RegistryValueKind.DWord)
            Reg.RootKey = Reg.ERegRoot.eRegRoot_HKeyCurrentUser

            Dim keys As String() = Nothing
            Assert.Equal(2, Reg.GetAllSubKeys(preset & "\Lists", keys))
            Assert.Equal({Nothing, "one", "two"}, keys)

            ' Mono writes a key's values to its file up to three seconds after they change.
            Dim names As ArrayList = Nothing
            Dim until As Date = Date.Now.AddSeconds(10)
            Do
                names = Reg.GetAllValueNames(preset & "\Lists")
                If names.Count = 2 OrElse Date.Now > until Then Exit Do
                Threading.Thread.Sleep(200)
            Loop
            Assert.Equal(New Object() {"Delta", "Gamma"}, names.ToArray().OrderBy(Function(n) n).ToArray())

            Assert.Equal(0, Reg.GetAllSubKeys(preset & "\Missing", keys))
            Assert.Null(keys)
            Assert.Empty(Reg.GetAllValueNames(preset & "\Missing"))
        Finally
            Registry.CurrentUser.DeleteSubKeyTree(preset, False)
        End Try
    End Sub
End Class
