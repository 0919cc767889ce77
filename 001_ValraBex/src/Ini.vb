' Reads and writes entries in INI-style files through the Windows profile functions. Every method
' is shared and works on the one file held in m_sFile. InitCustom or InitCommon must therefore run
' before a read or write, and whichever ran last decides the file for every later call in the
' program. GetNumVal and GetStrValue record in bReadSuccess whether a value was found. The section
' readers turn the null-separated block the API returns into a string array.
Option Compare Text

Imports System.Runtime.InteropServices
Public Class Ini

	<DllImport("kernel32.dll", CharSet:=CharSet.Unicode)> _
	Private Shared Function GetPrivateProfileSection(ByVal lpAppName As String, <[In](), Out()> ByVal lpReturnedString() As Char, ByVal nSize As UInt32, ByVal lpFileName As String) As UInt32
	End Function

	<DllImport("kernel32.dll", CharSet:=CharSet.Unicode)> _
	Private Shared Function WritePrivateProfileSection(ByVal lpAppName As String, <[In](), Out()> ByVal lpString As String, ByVal lpFileName As String) As UInt32
	End Function

	' External declarations for access INI file
	' first with strings, then numbers
	Private Declare Function WritePrivateProfileString Lib "kernel32.dll" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer
	Private Declare Unicode Function GetPrivateProfileString Lib "kernel32.dll" Alias "GetPrivateProfileStringW" (ByVal lpApplicationName As String, _
			ByVal lpKeyName As String, _
			ByVal lpDefault As String, _
			ByVal lpReturnedString As String, _
			ByVal nSize As Integer, _
			ByVal lpFileName As String) As Integer

	Private Declare Function GetPrivateProfileInt Lib "kernel32" _
				 Alias "GetPrivateProfileIntA" _
				 (ByVal lpApplicationName As String, _
				  ByVal lpKeyName As String, _
				  ByVal nDefault As Integer, _
				  ByVal lpFileName As String) As Integer

	'Variables for files
	Private Shared m_sFile As String
	''' <summary>
	''' Set by GetNumVal and GetStrValue on each read; being shared, it reflects only the most
	''' recent read.
	''' </summary>
	Private Shared bReadSuccess As Boolean
	Private Shared sData As String


	' Properties to get/set internal members
	Public Property ReadSuccess() As Boolean
		Get
			On Error Resume Next
			ReadSuccess = bReadSuccess
		End Get
		Set(ByVal Value As Boolean)
			On Error Resume Next
			bReadSuccess = Value
		End Set
	End Property


	Shared Sub InitCustom(ByRef FileName As String)
		On Error Resume Next
		m_sFile = FileName
	End Sub
	''' <summary>
	''' Builds &lt;application folder&gt;\Lang\&lt;Helper.MyLang&gt;\&lt;FileName&gt;; with MyLang
	''' "English" and "Resources.dat" that is Lang\English\Resources.dat under the program folder.
	''' </summary>
	Shared Sub InitCommon(ByRef FileName As String)
        On Error Resume Next
        m_sFile = System.IO.Path.Combine(My.Application.Info.DirectoryPath, String.Concat("Lang\", Helper.MyLang, "\", FileName))
    End Sub

	' Function to read numeric value of specified entry
	' Input section: section from which read value
	'	key: key of which to read value
	'ReadSuccess returns false if read problem
	Shared Function GetNumVal(ByRef Section As String, ByRef Key As String) As Object
		On Error Resume Next
        Dim sDummy As Object
		' -1 is the default returned for a missing key, so a key that really holds -1 is also
		' reported as not read and comes back as 0.
		sDummy = GetPrivateProfileInt(Section, Key, -1, m_sFile)
        If CStr(sDummy) = "-1" Then
            bReadSuccess = False
            sDummy = 0
            Return sDummy
        End If
        bReadSuccess = True
        Return sDummy
    End Function

	' Function to read string value of specified entry
	' Input section: section from which read value
	'	key: key of which to read value
	' ReadSuccess returns false if read problem
	Shared Function GetStrValue(ByRef Section As String, ByRef Key As String) As String
		On Error Resume Next
		Dim sDummy As String
		Dim sRet As String
		Dim iLength As Integer
		' The API writes into this 1024-space buffer and returns the number of characters copied,
		' so a longer value comes back cut to 1023 characters.
		sDummy = Space(1024)
		iLength = GetPrivateProfileString(Section, Key, "", sDummy, sDummy.Length, m_sFile)
		' An empty value and a missing key both give length 0, so both set ReadSuccess to False
		' and return an empty string.
		If iLength > 0 Then
			sRet = sDummy.Substring(0, iLength)
			bReadSuccess = True
		Else
			sRet = ""
			bReadSuccess = False
		End If
		GetStrValue = sRet
	End Function

	Shared Sub SaveNumVal(ByRef Section As String, ByRef Key As String, ByVal iData As Object)
		On Error Resume Next
        sData = CStr(iData)
		WritePrivateProfileString(Section, Key, sData, m_sFile)

		' With a null section, key and value, this call makes Windows flush its cached copy of the
		' file, so the new entry is written out before the method returns.
		WritePrivateProfileString(vbNullString, vbNullString, vbNullString, m_sFile)
	End Sub


	Shared Sub SaveStrVal(ByRef Section As String, ByRef Key As String, ByVal sText As String)
		On Error Resume Next
		WritePrivateProfileString(Section, Key, sText, m_sFile)
		WritePrivateProfileString(vbNullString, vbNullString, vbNullString, m_sFile)
	End Sub

	Private Sub Class_Initialization()
		On Error Resume Next
        bReadSuccess = True
    End Sub

	Shared Function GetINISection(ByVal section As String) As String()
		On Error Resume Next
		Dim strCharLen As UInt32 = 32767 * 10
		Dim chrReturnedProfileSection(strCharLen - 1) As Char
		Dim lngRetVal As UInt32 = GetPrivateProfileSection(section, chrReturnedProfileSection, strCharLen, m_sFile)
		' The API returns the buffer size minus two when the section does not fit, and 0 when it
		' is empty or absent; both cases return Nothing.
		If lngRetVal = strCharLen - 2 Or lngRetVal = 0 Then
			Return Nothing
		End If
		Dim str As String = ""
		' The API separates entries with null characters. Each null except the last becomes a line
		' feed, which no entry of an INI file can hold.
		For i As Integer = 0 To lngRetVal - 1
			If chrReturnedProfileSection(i) <> ControlChars.NullChar Then
				str = str & chrReturnedProfileSection(i)
			Else
				If i <> lngRetVal - 1 Then
					str = str & vbLf
				End If
			End If
		Next
		str = Replace(str, "[" & section & "]", "")
		Dim StringsAray As String() = System.Text.RegularExpressions.Regex.Split(str, vbLf)
		For i As Integer = 0 To StringsAray.Length - 1
			str = StringsAray(i)
            ' Mid is 1-based and IndexOf 0-based, so adding 2 starts just after the first "=":
            ' "Key=Val" gives IndexOf 3 and Mid from 5, which is "Val". A line without "=" gives
            ' IndexOf -1 and is kept whole.
            str = Mid(str, str.IndexOf("=") + 2)
			StringsAray(i) = str
		Next
        Return StringsAray
    End Function


	''' <summary>
	''' Reads the section the same way as GetINISection but keeps each line as whole key=value text.
	''' </summary>
	Shared Function GetINISectionCustom(ByVal section As String) As String()
		On Error Resume Next
		Dim strCharLen As UInt32 = 32767 * 10
		Dim chrReturnedProfileSection(strCharLen - 1) As Char
		Dim lngRetVal As UInt32 = GetPrivateProfileSection(section, chrReturnedProfileSection, strCharLen, m_sFile)
		If lngRetVal = strCharLen - 2 Or lngRetVal = 0 Then
			Return Nothing
		End If
		Dim str As String = ""
		For i As Integer = 0 To lngRetVal - 1
			If chrReturnedProfileSection(i) <> ControlChars.NullChar Then
				str = str & chrReturnedProfileSection(i)
			Else
				If i <> lngRetVal - 1 Then
					str = str & vbLf
				End If
			End If
		Next
		str = Replace(str, "[" & section & "]", "")
        Dim StringsAray As String() = System.Text.RegularExpressions.Regex.Split(str, vbLf)
        Return StringsAray
    End Function

	''' <summary>
	''' Joins the lines, each followed by CR LF, and hands them to WritePrivateProfileSection, which
	''' replaces the section's contents in m_sFile.
	''' </summary>
	Shared Sub WriteINISectionCustom(ByVal section As String, ByVal StringAry() As String)
		On Error Resume Next
		Dim RetVal As UInt32
		Dim str As String = ""
        For i As Integer = 0 To StringAry.Length - 1
            str &= StringAry(i) & vbCrLf
        Next
        RetVal = WritePrivateProfileSection(section, str, m_sFile)
    End Sub

	''' <summary>
	''' The constructor is private, so the class is used only through its shared members.
	''' </summary>
	Private Sub New()
		Class_Initialization()
	End Sub

End Class
