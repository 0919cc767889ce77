Public Class Mathematic
	''' <summary>
	''' Keeps Value within Lower..Upper. For example, 50 with 400 and 1024 gives 400, and 5000
	''' gives 1024.
	''' </summary>
	Public Shared Function InRange(ByVal Lower As Long, ByVal Value As Long, ByVal Upper As Long) As Long
		If Value < Lower Then Return Lower
		If Value > Upper Then Return Upper
		Return Value
	End Function
End Class
