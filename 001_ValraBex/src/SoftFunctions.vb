' Prepares the program's message and input dialogs and looks up localized texts. SetInputDialog
' and MyMes fill the shared InputDialogSet or MyMessSetup, then raise Helper.Connection with
' General, Data and the text "myinput" or "mymess". A handler shows the dialog from those fields
' and reports the button through SetResponseType; callers then read MyMessSetup.Response. Message
' shows a standard MsgBox instead. Numeric arguments are resource ids, read from Resources.dat or
' Errors.dat in a section named after the Messkeys value, and each lookup re-points the shared Ini
' file.
Option Compare Text

Imports System.Drawing.Printing
#If Not Mini Then
Public Class SoftFunctions
	Public Structure InputDialogStruct
		Dim Title As String
		Dim Prompt As String
		Dim UserAnswer As String
		Dim Accepted As Boolean
		Dim PassChars As Boolean
		Dim MinChars As Short
	End Structure
	Public Enum MessageResponsesEnum
		NotAnswered
		Yes
		YesToAll
		No
		NoToAll
		Cancel
		Abort
		Ignore
		UseExists
	End Enum
	''' <summary>
	''' Kom1 to Kom3 are the three text lines and TypNapisow is the button set; the remaining fields
	''' carry layout and the answer between MyMes, the dialog handler and SetResponseType.
	''' </summary>
	Public Structure MyMessSetupStruc
		Dim Kom1 As String
		Dim Kom2 As String
		Dim Kom3 As String
		Dim Title As String
		Dim DialogWidth As Single
		Dim DoNotAskVisible As Boolean
        Dim DefaultButton As Byte
		Dim TypNapisow As MyMessageButtonsType
		Dim TypeIcon As MyMsgIcons
		Dim Response As MessageResponsesEnum
		Dim DoNotShowChecked As Boolean
	End Structure
	Public Enum MyMessageButtonsType
        Yes_YesToAll_No_NoToAll_Cancel = 0
        Yes_YesToAll_Cancel = 1
        Yes_YesToAll_No_Cancel = 2
        Abort_UseExists_Ignore = 3
        Yes_No = 4
	End Enum

	Public Enum MyMsgIcons
		icon_Exclamation = 0
		icon_Warning = 1
		icon_Question = 2
		icon_Error = 3
        icon_Info = 4
    End Enum

    Public Shared InputDialogSet As InputDialogStruct

	Public Shared MyMessSetup As MyMessSetupStruc


	Private Shared licz As Integer
	''' <summary>
	''' Resets Accepted and preloads TipAnswer as the answer before asking the handler to show the
	''' input dialog; OwnerForm travels boxed in AddData.
	''' </summary>
	Public Shared Sub SetInputDialog(ByVal Title As String, ByVal Prompt As String, ByVal TipAnswer As String, ByVal PassChars As Boolean, Optional ByVal MinChars As Short = 0, Optional ByVal OwnerForm As Short = 0)
        On Error Resume Next
        If Title = "" Then
            Title = Helper.SoftName
        End If
        InputDialogSet.MinChars = MinChars
		InputDialogSet.Accepted = False
		InputDialogSet.Title = Title
		InputDialogSet.Prompt = Prompt
		InputDialogSet.UserAnswer = TipAnswer
		InputDialogSet.PassChars = PassChars
        Helper.RaiseMyEvent(Helper.Messkeys.General, Helper.ConnectionTypes.Data, 0, 0, 0, "", "", "", "myinput", CObj(OwnerForm), 0)
    End Sub


	Public Shared Sub MyMes(ByVal HlpId As Helper.Messkeys, ByVal Kom As Object, ByVal Kom2 As Object, ByVal Kom3 As Object, ByVal DefButton As Byte, ByVal TypeIcon As MyMsgIcons, ByVal TypNapisow As MyMessageButtonsType, ByVal Tytul As Object, Optional ByVal ShowDoNotAsk As Boolean = False)
		On Error Resume Next
		Dim HlpSStr As String = HlpId.ToString
		Ini.InitCommon("Resources.dat")
		' IsNumeric also accepts numeric strings, so "12" is looked up as id 12 just like the
		' number 12. An id of 0 means an empty line, and other text is shown as given. The three
		' lines and the title follow the same rule, except that a title of 0 gives
		' Helper.SoftName.
		If IsNumeric(Kom) Then
            If CInt(Kom) = 0 Then
                MyMessSetup.Kom1 = ""
            Else
                MyMessSetup.Kom1 = Ini.GetStrValue(HlpSStr, CStr(Kom))
            End If
        Else
            MyMessSetup.Kom1 = Kom
        End If
		If IsNumeric(Kom2) Then
            If CInt(Kom2) = 0 Then
                MyMessSetup.Kom2 = ""
            Else
                MyMessSetup.Kom2 = Ini.GetStrValue(HlpSStr, CStr(Kom2))
            End If
        Else
            MyMessSetup.Kom2 = Kom2
        End If
		If IsNumeric(Kom3) Then
            If CInt(Kom3) = 0 Then
                MyMessSetup.Kom3 = ""
            Else
                MyMessSetup.Kom3 = Ini.GetStrValue(HlpSStr, CStr(Kom3))
            End If
        Else
            MyMessSetup.Kom3 = Kom3
        End If
		If IsNumeric(Tytul) Then
            If CInt(Tytul) = 0 Then
                MyMessSetup.Title = Helper.SoftName
            Else
                MyMessSetup.Title = Ini.GetStrValue(HlpSStr, CStr(Tytul))
            End If
        Else
            MyMessSetup.Title = Tytul
        End If
        ' The label exists only to supply a Graphics object that measures the lines in
        ' Options.SoftFont; both are disposed below.
        Dim lab As New Label
        lab.Font = Options.SoftFont
        Dim gr As Graphics = lab.CreateGraphics
        Dim rozm1 As SizeF = gr.MeasureString(MyMessSetup.Kom1, lab.Font)
		Dim rozm2 As SizeF = gr.MeasureString(MyMessSetup.Kom2, lab.Font)
		Dim rozm3 As SizeF = gr.MeasureString(MyMessSetup.Kom3, lab.Font)
		Dim MaxVal As Integer
		MaxVal = CInt(Math.Max(rozm1.Width, rozm2.Width))
		MaxVal = CInt(Math.Max(MaxVal, rozm3.Width))
		' The dialog width is the widest line plus 145: lines measuring 300, 120 and 0 give 445.
		MyMessSetup.DialogWidth = MaxVal + 145
        MyMessSetup.TypeIcon = TypeIcon
        MyMessSetup.TypNapisow = TypNapisow
        MyMessSetup.DefaultButton = DefButton 'ustawia ktory przycisk ma byc defaultowy
        MyMessSetup.DoNotAskVisible = ShowDoNotAsk
		MyMessSetup.DoNotShowChecked = False 'Wymuszany domyslny
        gr.Dispose()
        lab.Dispose()
		' Reset before the event is raised, so Response stays NotAnswered unless a handler calls
		' SetResponseType.
		MyMessSetup.Response = MessageResponsesEnum.NotAnswered 'domyslny odpowiedz na message
        Helper.RaiseMyEvent(Helper.Messkeys.General, Helper.ConnectionTypes.Data, 0, 0, 0, "", "", "", "mymess", 0, 0)
    End Sub

	''' <summary>
	''' ButtonClikced is the 1-based position of the button in the order the button-set name lists
	''' them: with Yes_YesToAll_No_Cancel, 3 gives No and 4 gives Cancel. A number outside the set
	''' leaves Response as it was.
	''' </summary>
	Public Shared Sub SetResponseType(ByVal ButtonClikced As Byte, Optional ByVal DoNotShowChecked As Boolean = False)
		On Error Resume Next
		MyMessSetup.DoNotShowChecked = DoNotShowChecked
		Select Case MyMessSetup.TypNapisow
			Case MyMessageButtonsType.Abort_UseExists_Ignore
				Select Case ButtonClikced
					Case 1
						MyMessSetup.Response = MessageResponsesEnum.Abort
					Case 2
						MyMessSetup.Response = MessageResponsesEnum.UseExists
					Case 3
						MyMessSetup.Response = MessageResponsesEnum.Ignore
				End Select
			Case MyMessageButtonsType.Yes_No
				Select Case ButtonClikced
					Case 1
						MyMessSetup.Response = MessageResponsesEnum.Yes
					Case 2
						MyMessSetup.Response = MessageResponsesEnum.No
				End Select
			Case MyMessageButtonsType.Yes_YesToAll_Cancel
				Select Case ButtonClikced
					Case 1
						MyMessSetup.Response = MessageResponsesEnum.Yes
					Case 2
						MyMessSetup.Response = MessageResponsesEnum.YesToAll
					Case 3
						MyMessSetup.Response = MessageResponsesEnum.Cancel
				End Select
			Case MyMessageButtonsType.Yes_YesToAll_No_Cancel
				Select Case ButtonClikced
					Case 1
						MyMessSetup.Response = MessageResponsesEnum.Yes
					Case 2
						MyMessSetup.Response = MessageResponsesEnum.YesToAll
					Case 3
						MyMessSetup.Response = MessageResponsesEnum.No
					Case 4
						MyMessSetup.Response = MessageResponsesEnum.Cancel
				End Select
			Case MyMessageButtonsType.Yes_YesToAll_No_NoToAll_Cancel
				Select Case ButtonClikced
					Case 1
						MyMessSetup.Response = MessageResponsesEnum.Yes
					Case 2
						MyMessSetup.Response = MessageResponsesEnum.YesToAll
					Case 3
						MyMessSetup.Response = MessageResponsesEnum.No
					Case 4
						MyMessSetup.Response = MessageResponsesEnum.NoToAll
					Case 5
                        MyMessSetup.Response = MessageResponsesEnum.Cancel
                End Select
		End Select
    End Sub

	Public Shared Function GetSpecErrorMessage(ByRef Keyo As String, ByVal ErrorIndex As Short) As String
        On Error Resume Next
        ' Points the shared Ini file at Errors.dat, so any later Ini read that expects another
        ' file must set it again.
        Ini.InitCommon("Errors.dat")
        Declarations.Tempstring = Ini.GetStrValue(Keyo, CStr(ErrorIndex))
		Return Declarations.Tempstring
	End Function
	Public Shared Function Message(ByVal HlpId As Helper.Messkeys, ByVal Kom As Object, ByVal Kom2 As Object, ByVal Kom3 As Object, ByVal Przyciski As MsgBoxStyle, ByVal Tytul As Object) As MsgBoxResult
        On Error Resume Next
        Dim HlpSStr As String = HlpId.ToString
        Dim MessBoxResults As MsgBoxResult
		' For Help the texts skip the resource lookup and are shown as given, so 5 shows as "5",
		' and MsgBoxHelp adds a Help button.
		If HlpId = Helper.Messkeys.Help Then
			Przyciski = Przyciski Or MsgBoxStyle.MsgBoxHelp
		Else
			Ini.InitCommon("Resources.dat")
			If IsNumeric(Kom) Then
                If CInt(Kom) = 0 Then
                    Kom = ""
                Else
                    Kom = Ini.GetStrValue(HlpSStr, CStr(Kom))
                End If

			End If
			If IsNumeric(Kom2) Then
                If CInt(Kom2) = 0 Then
                    Kom2 = ""
                Else
                    Kom2 = Ini.GetStrValue(HlpSStr, CStr(Kom2))
                End If

			End If
			If IsNumeric(Kom3) Then
                If CInt(Kom3) = 0 Then
                    Kom3 = ""
                Else
                    Kom3 = Ini.GetStrValue(HlpSStr, CStr(Kom3))
                End If

			End If
		End If
        ' The three lines are joined with CR, so empty ones still leave line breaks: "A", 0, 0
        ' gives "A" followed by two CRs.
        Dim CalyString As String = CStr(Kom) & vbCr & CStr(Kom2) & vbCr & CStr(Kom3)
		' A string title is used as given even when it holds digits, unlike in MyMes. A number 0
		' gives Helper.SoftName, and any other number is looked up in the HlpId section of the
		' current Ini file.
		If TypeName(Tytul) = "String" Then
			MessBoxResults = MsgBox(CalyString, MsgBoxStyle.OkOnly Or Przyciski, Tytul)
			Return MessBoxResults
		Else
			Select Case CStr(Tytul)
				Case "0"
					MessBoxResults = MsgBox(CalyString, MsgBoxStyle.OkOnly Or Przyciski, Helper.SoftName)
				Case Else
					Tytul = Ini.GetStrValue(HlpSStr, CStr(Tytul))
					MessBoxResults = MsgBox(CalyString, MsgBoxStyle.OkOnly Or Przyciski, Tytul)
			End Select
		End If
		Return MessBoxResults
	End Function


	''' <summary>
	''' licz counts the calls, and Application.DoEvents runs on every sixth one, so window messages
	''' are processed once per six calls.
	''' </summary>
	Public Shared Sub EventDo()
		On Error Resume Next
        licz += 1
        If licz > 5 Then
            Application.DoEvents()
            licz = 0
        End If
    End Sub

	''' <summary>
	''' Returns resource NrResource from the section named after KeySi in Resources.dat; an absent
	''' entry gives an empty string.
	''' </summary>
	Public Shared Function SI(ByVal KeySi As Helper.Messkeys, ByRef NrResource As Short) As String
		On Error Resume Next
        Ini.InitCommon("Resources.dat")
        Dim tmpS As String = KeySi.ToString
        Return Ini.GetStrValue(tmpS, CStr(NrResource))
    End Function

	Public Shared Function PasswordCompare(ByVal vPass As String, ByVal vPassToConfirm As String) As Boolean
		On Error Resume Next
		' A blank or whitespace-only entry shows General message 88 or 89 and returns False before
		' any comparison.
		If Trim(vPass) = "" Then
			Message(Helper.Messkeys.General, 88, 0, 0, MsgBoxStyle.Exclamation, Helper.SoftName)
			Return False
        End If
        If Trim(vPassToConfirm) = "" Then
            Message(Helper.Messkeys.General, 89, 0, 0, MsgBoxStyle.Exclamation, Helper.SoftName)
            Return False
        End If
        ' Compares using the program's culture, case-sensitive (ignoreCase False). A mismatch
        ' shows FileManager messages 81 and 80 and reaches End Function without a Return, which
        ' gives False.
        Dim MyComparer As StringComparer = System.StringComparer.Create(WorldLocalization.GetSoftwareCulture(), False)
        If MyComparer.Compare(vPass, vPassToConfirm) = 0 Then
            Return True
        Else
            Message(Helper.Messkeys.FileManager, 81, 80, 0, MsgBoxStyle.Information, Helper.SoftName)
        End If
    End Function

End Class
#End If
