Imports System.IO

Public Class IniTests

    <Fact>
    Public Sub ReadsAndWritesStringsNumbersAndSections()
        Dim iniFile As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".ini")
        Try
            ' InitCustom sets the shared file that every later Save and Get call in this test
            ' uses.
            Ini.InitCustom(iniFile)
            Ini.SaveStrVal("Main", "Name", "Bob")
            Ini.SaveNumVal("Main", "Count", 42)
            ' Section and key names are matched without regard to case, so this overwrites Name
            ' rather than adding a second key.
            Ini.SaveStrVal("MAIN", "name", "Alice")
            Assert.Equal("Alice", Ini.GetStrValue("main", "NAME"))
            Assert.Equal(42, Ini.GetNumVal("Main", "Count"))

            ' Writing a section replaces all of its lines, as the second write to List shows.
            Ini.WriteINISectionCustom("List", {"a=1", "b=2"})
            Assert.Equal({"a=1", "b=2"}, Ini.GetINISectionCustom("List"))
            ' GetINISection gives only the values, while GetINISectionCustom gives the whole
            ' key=value lines.
            Assert.Equal({"1", "2"}, Ini.GetINISection("List"))
            Ini.WriteINISectionCustom("List", {"c=Zażółć gęślą jaźń"})
            Assert.Equal({"c=Zażółć gęślą jaźń"}, Ini.GetINISectionCustom("List"))
            ' A "#" inside a value is kept, not taken as the start of a comment.
            Ini.WriteINISectionCustom("Color", {"ColorDepth=32", "Tint=#color red"})
            Assert.Equal({"ColorDepth=32", "Tint=#color red"}, Ini.GetINISectionCustom("Color"))
            Assert.Equal({"32", "#color red"}, Ini.GetINISection("Color"))
            ' Rewriting other sections leaves Main untouched.
            Assert.Equal("Alice", Ini.GetStrValue("Main", "Name"))
        Finally
            File.Delete(iniFile)
        End Try
    End Sub

    <Fact>
    Public Sub MissingKeysAndSectionsReadAsEmpty()
        Dim iniFile As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".ini")
        ' A hand-written file with padding around the key and value, a negative number and a
        ' quoted value.
        File.WriteAllText(iniFile, "[Main]" & vbCrLf & "  Name =  Bob  " & vbCrLf & "Count=-1" & vbCrLf & "Quoted=""  spaced  """ & vbCrLf)
        Try
            Ini.InitCustom(iniFile)
            Assert.Equal("Bob", Ini.GetStrValue("Main", "Name"))
            Assert.Equal("", Ini.GetStrValue("Main", "Missing"))
            ' Outer spaces are trimmed from values, while the quotes are removed and the spaces
            ' inside them are kept.
            Assert.Equal("  spaced  ", Ini.GetStrValue("Main", "Quoted"))
            Assert.Equal(0, Ini.GetNumVal("Main", "Missing"))
            ' A stored -1 reads back as 0, the same as a missing key.
            Assert.Equal(0, Ini.GetNumVal("Main", "Count"))
            ' A missing section gives Nothing, not an empty array.
            Assert.Null(Ini.GetINISectionCustom("Other"))
        Finally
            File.Delete(iniFile)
        End Try
    End Sub

    <Fact>
    Public Sub InitCommonReadsTheLanguageFolderBesideTheAssembly()
        Helper.MyLang = "English"
        ' InitCommon takes only a file name and reads it from Lang\<Helper.MyLang> beside the
        ' assembly.
        Ini.InitCommon("Resources.dat")
        Assert.Equal("The two passwords differ.", Ini.GetStrValue("FileManager", "81"))
    End Sub
End Class
