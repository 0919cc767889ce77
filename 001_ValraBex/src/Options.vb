Imports System.Drawing.Printing
#If Not Mini Then
Public Class Options
	''' <summary>
	''' Font used by MyMes to measure message lines when sizing the dialog.
	''' </summary>
	Public Shared SoftFont As New Font("Tahoma", 10)
    Public Shared LanguageChoosed As String = ""
#Region "Config options"
    Friend Shared m_DefaultFontForCode As Font
#End Region

    Sub New()

	End Sub
End Class
#End If
