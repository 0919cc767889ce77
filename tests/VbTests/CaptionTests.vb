Imports System.IO

''' <summary>
''' Each caption test writes its own language file and removes it again, so nothing depends on files
''' shipped with the tests.
''' </summary>
Public Class CaptionTests

    <Fact>
    Public Sub CaptionsComeFromTheLanguageFile()
        ' Captions are read from Lang\<Helper.MyLang> beside the assembly, so the folder is named
        ' like the language set two lines below.
        Dim folder As String = Path.Combine(My.Application.Info.DirectoryPath, "Lang", "Captions")
        Directory.CreateDirectory(folder)
        File.WriteAllText(Path.Combine(folder, "Interface.dat"), "[MainForm]" & vbCrLf & "Title=Proofs" & vbCrLf & "Open=&Open file" & vbCrLf & "Name=Zażółć gęślą jaźń" & vbCrLf)
        Helper.MyLang = "Captions"
        Try
            SoftInterface.Preprocess("Interface.dat", "MainForm")
            ' After Preprocess, keys are entry numbers within the section. "2" is the second of
            ' its three lines, and "7" is past the end, so the default comes back.
            Assert.Equal("&Open file", SoftInterface.GetCaption("MainForm", "2", "Open"))
            Assert.Equal("Open", SoftInterface.GetCaption("MainForm", "7", "Open"))
            Assert.Equal("Zażółć gęślą jaźń", SoftInterface.GetCaption("MainForm", "3", "x"))

            ' Release drops the numbered lookup, so keys are entry names again. A missing name
            ' returns the default with its spaces trimmed.
            SoftInterface.Release()
            Assert.Equal("Proofs", SoftInterface.GetCaption("MainForm", "Title", "Default"))
            Assert.Equal("Default", SoftInterface.GetCaption("MainForm", "Missing", " Default "))

            ' PreprocessCustom takes a full path, and its numbered entries give back the whole
            ' line, key included.
            SoftInterface.PreprocessCustom(Path.Combine(folder, "Interface.dat"), "MainForm")
            Assert.Equal("Title=Proofs", SoftInterface.GetCaption("MainForm", "1", "Default"))
        Finally
            SoftInterface.Release()
            Directory.Delete(folder, True)
        End Try
    End Sub

    <Fact>
    Public Sub CheckCaptionSyntaxDoublesSingleAmpersands()
        ' A lone & is doubled so it shows as text, while an existing && is left as it is.
        Assert.Equal("Save && Exit", SoftInterface.CheckCaptionSyntax("Save & Exit"))
        Assert.Equal("A && B & C", SoftInterface.CheckCaptionSyntax("A && B & C"))
    End Sub
End Class
