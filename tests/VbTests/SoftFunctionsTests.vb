Imports System.IO

''' <summary>
''' Each test adds the shared OnConnection as the host and removes it in Finally. The shared fields
''' carry what the event passed back to the asserts.
''' </summary>
Public Class SoftFunctionsTests

    ''' <summary>
    ''' The PlainText of the last request raised, for example "mymess" or "myinput".
    ''' </summary>
    Private Shared Raised As String
    ''' <summary>
    ''' The AddData of the last request, which SetInputDialog fills with the owner it was given.
    ''' </summary>
    Private Shared RaisedOwner As Object
    ''' <summary>
    ''' The button place the handler chooses when a message is raised.
    ''' </summary>
    Private Shared ButtonToClick As Byte

    ''' <summary>
    ''' Plays the host: notes what was raised and answers a message with ButtonToClick.
    ''' </summary>
    Private Shared Sub OnConnection(ByVal HpId As Helper.Messkeys, ByVal ID As Helper.ConnectionTypes, ByVal SIData1 As Object, ByVal SIData2 As Object, ByVal SIData3 As Object, ByVal SIData1Plus As String, ByVal SIData2Plus As String, ByVal SIData3Plus As String, ByVal PlainText As String, ByRef AddData As Object, ByRef AddData2 As Object)
        Raised = PlainText
        RaisedOwner = AddData
        ' Only message requests get an answer, and the choice is made before MyMes returns.
        If PlainText = "mymess" Then SoftFunctions.SetResponseType(ButtonToClick)
    End Sub

    <Fact>
    Public Sub MyMesFillsTheSetupAndTheHandlerAnswers()
        Helper.MyLang = "English"
        Helper.SoftName = "Proofs"
        ' Place 3 of the Yes_YesToAll_No_Cancel set is No, as the assertion on Response shows.
        ButtonToClick = 3
        AddHandler Helper.Connection, AddressOf OnConnection
        Try
            ' Text 81 is read from the FileManager section of the English resources into Kom1. The
            ' second text is given as a string and lands in Kom2 unchanged, while Kom3 stays
            ' empty.
            SoftFunctions.MyMes(Helper.Messkeys.FileManager, 81, "Try again", 0, 1, SoftFunctions.MyMsgIcons.icon_Question, SoftFunctions.MyMessageButtonsType.Yes_YesToAll_No_Cancel, 0)
        Finally
            ' Removed in Finally so the handler never answers requests raised by later tests.
            RemoveHandler Helper.Connection, AddressOf OnConnection
        End Try
        Assert.Equal("mymess", Raised)
        With SoftFunctions.MyMessSetup
            Assert.Equal("The two passwords differ.", .Kom1)
            Assert.Equal("Try again", .Kom2)
            Assert.Equal("", .Kom3)
            ' The title defaults to Helper.SoftName.
            Assert.Equal("Proofs", .Title)
            Assert.Equal(SoftFunctions.MessageResponsesEnum.No, .Response)
            Using lab As New Label
                ' DialogWidth is the measured width of the widest text in SoftFont, converted to a
                ' whole number, plus 145. Kom1 is the longest text here.
                Dim widest As Single = lab.CreateGraphics().MeasureString(.Kom1, Options.SoftFont).Width
                Assert.Equal(CSng(CInt(widest) + 145), .DialogWidth)
            End Using
        End With
    End Sub

    <Fact>
    Public Sub SetResponseTypeReadsTheButtonByItsPlace()
        ' Each row gives a button set, a place and the answer that place stands for. Place 9 lies
        ' past every set, so it stays NotAnswered.
        Dim answers = {(SoftFunctions.MyMessageButtonsType.Abort_UseExists_Ignore, 2, SoftFunctions.MessageResponsesEnum.UseExists),
                       (SoftFunctions.MyMessageButtonsType.Yes_No, 2, SoftFunctions.MessageResponsesEnum.No),
                       (SoftFunctions.MyMessageButtonsType.Yes_YesToAll_Cancel, 3, SoftFunctions.MessageResponsesEnum.Cancel),
                       (SoftFunctions.MyMessageButtonsType.Yes_YesToAll_No_NoToAll_Cancel, 4, SoftFunctions.MessageResponsesEnum.NoToAll),
                       (SoftFunctions.MyMessageButtonsType.Yes_No, 9, SoftFunctions.MessageResponsesEnum.NotAnswered)}
        For Each answer In answers
            SoftFunctions.MyMessSetup.TypNapisow = answer.Item1
            ' Reset so each row shows the answer from its own SetResponseType call.
            SoftFunctions.MyMessSetup.Response = SoftFunctions.MessageResponsesEnum.NotAnswered
            ' True as the second argument marks the "do not show" box as checked.
            SoftFunctions.SetResponseType(answer.Item2, True)
            Assert.Equal(answer.Item3, SoftFunctions.MyMessSetup.Response)
            Assert.True(SoftFunctions.MyMessSetup.DoNotShowChecked)
        Next
    End Sub

    <Fact>
    Public Sub SetInputDialogFillsTheSetupAndRaisesMyinput()
        Helper.SoftName = "Proofs"
        ' Set beforehand to show that SetInputDialog clears Accepted to False.
        SoftFunctions.InputDialogSet.Accepted = True
        AddHandler Helper.Connection, AddressOf OnConnection
        Try
            ' An empty title falls back to SoftName. 3 becomes MinChars, and 7 is passed on as
            ' AddData as a Short.
            SoftFunctions.SetInputDialog("", "Name?", "Bob", True, 3, 7)
        Finally
            RemoveHandler Helper.Connection, AddressOf OnConnection
        End Try
        Assert.Equal("myinput", Raised)
        Assert.Equal(7S, RaisedOwner)
        With SoftFunctions.InputDialogSet
            Assert.Equal("Proofs", .Title)
            Assert.Equal("Name?", .Prompt)
            Assert.Equal("Bob", .UserAnswer)
            Assert.Equal(3S, .MinChars)
            Assert.True(.PassChars)
            Assert.False(.Accepted)
        End With
    End Sub

    <Fact>
    Public Sub ResourceAndErrorStringsComeFromTheLanguageFolder()
        Helper.MyLang = "English"
        Assert.Equal("The password is empty.", SoftFunctions.SI(Helper.Messkeys.General, 88))
        ' A number with no entry gives "" rather than Nothing.
        Assert.Equal("", SoftFunctions.SI(Helper.Messkeys.General, 1))

        Dim folder As String = Path.Combine(My.Application.Info.DirectoryPath, "Lang", "Errors")
        Directory.CreateDirectory(folder)
        ' GetSpecErrorMessage reads Errors.dat under Lang\<Helper.MyLang>, using the first
        ' argument as the section and the number as the key.
        File.WriteAllText(Path.Combine(folder, "Errors.dat"), "[Cddb]" & vbCrLf & "5=The disc is not known." & vbCrLf)
        Helper.MyLang = "Errors"
        Try
            Assert.Equal("The disc is not known.", SoftFunctions.GetSpecErrorMessage("Cddb", 5))
            Assert.Equal("", SoftFunctions.GetSpecErrorMessage("Cddb", 6))
        Finally
            Directory.Delete(folder, True)
        End Try
    End Sub

    <Fact>
    Public Sub PasswordCompareAcceptsEqualPasswords()
        Assert.True(SoftFunctions.PasswordCompare("s3cret", "s3cret"))
    End Sub
End Class
