Imports System.Drawing.Printing
#If Not Mini Then
Public Class Options
	''' <summary>
	''' Font used by MyMes to measure message lines when sizing the dialog.
	''' </summary>
	Public Shared SoftFont As New Font("Tahoma", 10)
    Public Shared LanguageChoosed As String = ""
	''' <summary>
	''' Culture chosen by WorldLocalization.SetGlobalization(Country).
	''' </summary>
	Public Shared SoftCulture As System.Globalization.CultureInfo
#Region "Config options"
    Friend Shared m_DefaultFontForCode As Font
#End Region

	''' <summary>
	''' Reads the font stored for a language as FontConverter text, such as "Tahoma, 10pt", and
	''' makes it SoftFont. With nothing stored, SoftFont stays as it is.
	''' </summary>
	Public Shared Function GetFont(ByVal KeyName As String, ByVal ValueName As String, ByVal UsePreset As Boolean) As Font
		On Error Resume Next
		Dim FontText As String = CStr(Reg.GetValue(UsePreset, KeyName, ValueName, ""))
		If FontText > "" Then SoftFont = CType(New FontConverter().ConvertFromInvariantString(FontText), Font)
		Return SoftFont
	End Function

    Sub New()

	End Sub
End Class
#End If
