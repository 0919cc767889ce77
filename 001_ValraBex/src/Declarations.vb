' Declares shared public variables: a string buffer and two integer positions.
Option Compare Text
Option Explicit On
Option Strict Off


Module Declarations
    Public Tempstring As String
    Public MarkerPos, EndMarkerPos As Integer
End Module
