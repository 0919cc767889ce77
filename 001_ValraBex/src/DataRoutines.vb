' Shared helpers cut text between markers or quotes, compare version strings, pick a date out of
' free text, turn byte arrays into delimited number strings and back, and test or tally byte
' arrays. The text cutters, SqueezeWhiteSpaces and FindDateInString keep their working text in
' Tempstring, and some keep positions in MarkerPos and EndMarkerPos. None of these are declared in
' this class, so each call overwrites what the previous call left there. Most routines run under
' On Error Resume Next: a failing statement is skipped, and the result is whatever value survived,
' often empty, Nothing or 0. Option Compare Text makes the =, > and Select Case string tests
' case-insensitive, and the 1D and 2D number-string writers produce the layouts that
' ConvertStringToByteArray and ConvertStringTo2DimByteArray read back.
Option Compare Text
Imports System.Text
Imports ValraBex.Declarations
Imports System.Windows.Forms
Imports System.Globalization
Imports System.Text.RegularExpressions

Public Class DataRoutines

    ''' <summary>
    ''' Mid is 1-based and takes a length, so the cut runs from EntryStartPosition to EndPosition -
    ''' 1. For example, ab"cd"ef with 3 and 7 takes "cd" with its quotes, and the quote removal and
    ''' trim leave cd.
    ''' </summary>
    Public Shared Function StrBetweenPositions(ByRef StrToSearch As String, ByRef EntryStartPosition As Integer, ByRef EndPosition As Integer) As String
        On Error Resume Next
        'wycina porcje tekstu pomiedzy zadanymi pozycjami
        Tempstring = String.Empty
        Tempstring = Mid(StrToSearch, EntryStartPosition, EndPosition - EntryStartPosition)
        ' All double quotes are stripped, not only the enclosing ones, so quotes inside the
        ' extracted text are lost too; the other cutters do the same.
        Tempstring = Tempstring.Replace(Chr(34), String.Empty)
        Tempstring = Tempstring.Trim
        Return Tempstring
    End Function

    Public Shared Function BetweenCharsIncluded(ByRef StrToSearch As String, ByRef ParseEntry As String,
                                       ByRef EndEntry As String) As String
        On Error Resume Next
        'zwraca zawartosc pomiedzy zdefiniowanymi wyrazeniami: ParseEntry i EndEntry
        Dim StartPos As Integer
        Dim EndPos As Integer
        Tempstring = String.Empty
        ' StrToSearch is ByRef, so a caller passing a variable gets it back with whitespace runs
        ' collapsed, and the positions below refer to this squeezed text.
        StrToSearch = SqueezeWhiteSpaces(StrToSearch)
        StartPos = InStr(StrToSearch, ParseEntry, CompareMethod.Text)
        If StartPos = 0 Then Return ""
        ' The end marker is searched only after the whole start marker, so text inside ParseEntry
        ' can't end the match early.
        EndPos = InStr(StartPos + ParseEntry.Length, StrToSearch, EndEntry, CompareMethod.Text)
        If EndPos = 0 Then Return ""
        ' The length reaches the end of EndEntry, so both markers are kept. In x <a> 1 </a> with
        ' <a> and </a>, StartPos 3 and EndPos 9 give 9 - 3 + 4 = 10 characters, <a> 1 </a>.
        Tempstring = Mid(StrToSearch, StartPos, EndPos - StartPos + EndEntry.Length)
        Tempstring = Tempstring.Replace(Chr(34), String.Empty)
        Tempstring = Tempstring.Trim
        Return Tempstring
    End Function

    Public Shared Function BetweenChars(ByRef StrToSearch As String, ByRef ParseEntry As String,
                                  ByRef EndEntry As String) As String
        On Error Resume Next
        'zwraca zawartosc pomiedzy zdefiniowanymi wyrazeniami: ParseEntry i EndEntry
        Tempstring = String.Empty
        ' Unlike BetweenCharsIncluded, this works on the text as given, without squeezing
        ' whitespace.
        MarkerPos = InStr(StrToSearch, ParseEntry, CompareMethod.Text)
        If MarkerPos = 0 Then Return ""
        ' If EndEntry is absent, EndMarkerPos is 0 and Mid gets a negative length and raises. The
        ' assignment is then skipped, and the empty Tempstring set above is returned.
        EndMarkerPos = InStr((MarkerPos + ParseEntry.Length), StrToSearch, EndEntry, CompareMethod.Text)
        ' Start and length skip the start marker. In key="val"; with key= and ;, MarkerPos 1 and
        ' EndMarkerPos 10 give Mid from 5 for 10 - 1 - 4 = 5 characters, "val", and the quotes are
        ' stripped next.
        Tempstring = Mid(StrToSearch, MarkerPos + ParseEntry.Length, EndMarkerPos - MarkerPos - ParseEntry.Length)
        Tempstring = Tempstring.Replace(Chr(34), String.Empty)
        Tempstring = Tempstring.Trim
        Return Tempstring
    End Function

    ''' <summary>
    ''' This function has no On Error handler, so exceptions reach the caller, and it cuts with
    ''' 0-based Substring rather than Mid.
    ''' </summary>
    Public Shared Function BetweenCharsAsFound(ByRef StrToSearch As String, ByRef ParseEntry As String,
                                      ByRef EndEntry As String) As String
        'zwraca zawartosc pomiedzy zdefiniowanymi wyrazeniami: ParseEntry i EndEntry
        Dim StartPos As Integer, EndPos As Integer
        Dim Strr As String = String.Empty
        StartPos = InStr(StrToSearch, ParseEntry, CompareMethod.Text)
        ' EndEntry is looked for from the start of the whole string, not after ParseEntry. If it
        ' occurs before the end of ParseEntry, the length below is negative and Substring throws.
        EndPos = InStr(StrToSearch, EndEntry, CompareMethod.Text)
        If StartPos > 0 Then
            ' The 1-based InStr position plus the marker length, minus 1, is the 0-based index
            ' just past the marker. When ParseEntry is missing, StartPos stays 0 and the cut
            ' starts at the beginning.
            StartPos = StartPos + ParseEntry.Length - 1
        End If
        If EndPos = 0 Then
            EndPos = StrToSearch.Length - StartPos
        Else
            ' This turns the 1-based end position into a length counted from StartPos. For a=5;
            ' with = and ;, StartPos is 2 and the length 4 - 1 - 2 = 1, so Substring(2, 1) gives
            ' 5. A missing EndEntry takes the rest of the string.
            EndPos = EndPos - 1 - StartPos
        End If
        Strr = StrToSearch.Substring(StartPos, EndPos)
        Strr = Strr.Replace(Chr(34), String.Empty)
        Strr = Strr.Trim
        Return Strr
    End Function

    Public Shared Function BetweenQuotesChars(ByRef StrToSearch As String, ByRef EntrySkad As String) As String
        On Error Resume Next
        'zwraca zawartosc badanego stringa EntrySkad pomiedzy cudzyslowiami
        Dim StartPos As Integer
        Dim EndPos As Integer
        Tempstring = String.Empty
        StartPos = 1
        EndPos = 0
        ' With no EntrySkad, the result is the text before the first quote. If there is no quote,
        ' EndPos is 0, Mid raises on the negative length, and "" comes back.
        If EntrySkad = "" Then
            EndPos = InStr(1, StrToSearch, ChrW(34), CompareMethod.Text)
        Else
            MarkerPos = InStr(StrToSearch, EntrySkad, CompareMethod.Text)
            If (MarkerPos = 0) Then Return ""
            ' StartPos lands on the opening quote and EndPos on the next one, so Mid includes the
            ' opening quote and Replace drops it. In name="Bob" x with name=, quotes at 6 and 10
            ' give Mid from 6 for 4 characters.
            StartPos = InStr(MarkerPos + EntrySkad.Length, StrToSearch, ChrW(34), CompareMethod.Text)
            EndPos = InStr(StartPos + 1, StrToSearch, ChrW(34), CompareMethod.Text)
        End If
        Tempstring = Mid(StrToSearch, StartPos, EndPos - StartPos)
        Tempstring = Tempstring.Replace(Chr(34), String.Empty)
        Tempstring = Tempstring.Trim
        Return Tempstring
    End Function

    Public Shared Function VersionDataCompare(ByVal VersBaseToCompare As String, ByVal VersToCompareWith As String) As Short
        On Error Resume Next
        'Funkcja porownuje 2 wersje typu 1.0.41.0 i 15.0.41.2 czyli wszystkie cyfry dzielone kropkami.
        'Dziala tak, ze podajemy 2 wersje i program porownuje te wersje od lewej do prawej. Gdy wystepuje
        'liczba niewiększa od drugiej (per kropka) funkcja od razu wychodzi zwracajac:
        '-1 dla sytuacji, gdy liczba z pierwszej jest mniejsza od liczby z drugiej wersji
        ' 0 gdy obie liczby identyczne
        ' 1 gdy liczba z pierwszej grupy jest wieksza od liczby z drugiej (gdy np. podamy nam 1.2.3.4 i 1.2.3.2 funkcja zwroci 1 i wyjdzie).
        Dim b1 As New System.Version(VersBaseToCompare)
        Dim b2 As New System.Version(VersToCompareWith)
        Return b1.CompareTo(b2)
    End Function

    Public Shared Function FindDateInString(ByVal StrToFindIn As String) As String
        On Error Resume Next
        Dim DatCandidate As String
        Dim DatCorrect As String
        Dim pCharDateSeparator As String
        Dim SplitArray() As String
        Dim oldSplitArray() As String
        Dim a As Integer
        Dim sD_Part1, sD_Part2, sD_Part3 As String
        DatCorrect = ""
        pCharDateSeparator = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.DateSeparator
        'sprawdz, czy jest jakakolwiek data w zalezności od separatora
        If InStr(StrToFindIn, pCharDateSeparator, CompareMethod.Text) = 0 Then Return DatCorrect
        ' With spaces present, the text is handled as words. Each word containing the separator is
        ' tried with IsDate, the first that passes is returned, and the field-by-field path below
        ' is never reached.
        If (InStr(StrToFindIn, Space(1), CompareMethod.Text) > 0) Then
            Tempstring = StrToFindIn
            Tempstring = Regex.Replace(Tempstring, " +", " ")
            Tempstring = Regex.Replace(Tempstring, " ", "^*^")
            Dim DW() As String
            DW = Split(Tempstring, "^*^")
            For a = 0 To DW.Length - 1
                If DW(a) > "" Then
                    If InStr(DW(a), pCharDateSeparator, CompareMethod.Text) > 0 Then
                        If IsDate(DW(a)) Then
                            DatCorrect = DW(a)
                            Return DatCorrect
                        End If
                    End If
                End If
            Next
            Return DatCorrect
        End If
        DatCandidate = ""
        sD_Part1 = "" : sD_Part2 = "" : sD_Part3 = ""
        ' Without spaces, the culture's short date pattern and the input are both split on the
        ' separator. The first letter of each pattern field says whether the matching input piece
        ' is a day, month or year.
        SplitArray = Split(System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern, pCharDateSeparator)
        oldSplitArray = Split(StrToFindIn, pCharDateSeparator)
        'SplitArray zawiera obecny format daty, np. "d/m/y" lub "m/d/y", oldSplitArray zawiera zawartosc dat ze stringu
        'teraz rozpozna, czy pierwszy split zawiera zawartosc dnia, czy miesiaca, czy roku. Jesli zawiera moge przypuszczac,
        'ze string zawiera date i na podstawie zawartosci moge to sprawdzic poprawnoscia.
        Tempstring = LCase(Left(SplitArray(0), 1))
        ' The first piece keeps its rightmost 2 characters (4 for a year), dropping text glued in
        ' front, and the third keeps its leftmost ones, dropping text glued after. With
        ' dd/MM/yyyy, ref12/05/2023abc gives 12, 05 and 2023.
        Select Case Tempstring
            Case "m" : sD_Part1 = Right(oldSplitArray(0), 2) : If Integer.Parse(sD_Part1) = 0 Then sD_Part1 = Right(oldSplitArray(0), 1)
            Case "d" : sD_Part1 = Right(oldSplitArray(0), 2) : If Integer.Parse(sD_Part1) = 0 Then sD_Part1 = Right(oldSplitArray(0), 1)
            Case "y" : sD_Part1 = Right(oldSplitArray(0), 4) : If Integer.Parse(sD_Part1) = 0 Then sD_Part1 = Right(oldSplitArray(0), 2)
        End Select
        Tempstring = LCase(Left(SplitArray(1), 1))
        Select Case Tempstring
            ' The middle piece is taken whole, without trimming.
            Case "m" : sD_Part2 = oldSplitArray(1)
            Case "d" : sD_Part2 = oldSplitArray(1)
            Case "y" : sD_Part2 = oldSplitArray(1)
        End Select
        Tempstring = LCase(Left(SplitArray(2), 1))
        Select Case Tempstring
            Case "m" : sD_Part3 = Left(oldSplitArray(2), 2) : If Integer.Parse(sD_Part3) = 0 Then sD_Part3 = Left(oldSplitArray(2), 1)
            Case "d" : sD_Part3 = Left(oldSplitArray(2), 2) : If Integer.Parse(sD_Part3) = 0 Then sD_Part3 = Left(oldSplitArray(2), 1)
            Case "y" : sD_Part3 = Left(oldSplitArray(2), 4) : If Integer.Parse(sD_Part3) = 0 Then sD_Part3 = Right(oldSplitArray(2), 2)
        End Select
        DatCandidate = sD_Part1 & pCharDateSeparator & sD_Part2 & pCharDateSeparator & sD_Part3
        ' A rebuilt string is returned only if IsDate accepts it in the current culture.
        If IsDate(DatCandidate) Then
            DatCorrect = DatCandidate
        End If
        Return DatCorrect
    End Function

    Public Shared Function EncodeByteArrayToString(ByVal Bytesy() As Byte, Optional ByVal SkadStart As Integer = 0,
                                             Optional ByVal Dlugosc As Integer = 0) As String
        On Error Resume Next
        'dekoduje tablice bajtow na stringa, jesli podano liczbe w Dlugosci, konwertuje sam ten odcinek
        Dim StrDecoded As String
        ' Dlugosc is a byte count from SkadStart; at 0 or less, the whole array is decoded and
        ' SkadStart is ignored. ASCII decoding turns bytes above 127 into question marks, and an
        ' out-of-range slice leaves the result Nothing.
        If Dlugosc > 0 Then
            StrDecoded = System.Text.Encoding.ASCII.GetString(Bytesy, SkadStart, Dlugosc)
            Return StrDecoded
        End If
        StrDecoded = System.Text.Encoding.ASCII.GetString(Bytesy)
        Return StrDecoded
    End Function

    Public Shared Function ConvertByteArrayToNumbersString(ByVal Bytesy() As Byte, Optional ByVal Delimiter As String = " ",
                                                     Optional ByVal AddDelimterToEnds As String = "",
                                                     Optional ByVal SkadStart As Integer = 0, Optional ByVal Dlugosc As Integer = 0,
                                                     Optional ByVal EncloseNumber As Boolean = False,
                                                     Optional ByVal AddDelimterDivider As String = "") As String
        On Error Resume Next
        Dim Wynik As String = ""
        Dim I As Integer
        ' Dlugosc is used as the last index, inclusive, not as a count, so SkadStart 2 with
        ' Dlugosc 4 writes elements 2, 3 and 4. With Dlugosc 0, the whole array is written.
        If EncloseNumber = True Then
            If Dlugosc > 0 Then
                For I = SkadStart To Dlugosc
                    ' Enclosed mode puts Delimiter on both sides of each number, so {1, 2} with |
                    ' gives |1||2|.
                    Wynik &= Delimiter & Bytesy(I) & Delimiter
                    If AddDelimterDivider > "" Then Wynik &= AddDelimterDivider
                Next
            Else
                For I = 0 To Bytesy.Length - 1
                    Wynik &= Delimiter & Bytesy(I) & Delimiter
                    If AddDelimterDivider > "" Then Wynik &= AddDelimterDivider
                Next
            End If
        Else
            If Dlugosc > 0 Then
                For I = SkadStart To Dlugosc
                    Wynik &= Bytesy(I) & Delimiter
                    If AddDelimterDivider > "" Then Wynik &= AddDelimterDivider
                Next
            Else
                For I = 0 To Bytesy.Length - 1
                    Wynik &= Bytesy(I) & Delimiter
                    If AddDelimterDivider > "" Then Wynik &= AddDelimterDivider
                Next
            End If
        End If
        ' AddDelimterToEnds is added only at the end, and when it is set the trailing delimiter
        ' stays. Otherwise plain mode trims it, so {1, 2, 3} with a space gives 1 2 3. TrimEnd
        ' treats Delimiter's characters as a set.
        If AddDelimterToEnds > "" Then
            Wynik &= AddDelimterToEnds
        Else
            If EncloseNumber = False Then Wynik = Wynik.TrimEnd(Delimiter.ToCharArray)
        End If
        Return Wynik
    End Function

    Public Shared Function Convert2DimmByteArrayToNumbersString(ByVal Bytesy(,) As Byte, Optional ByVal Delimiter As String = " ",
                                                          Optional ByVal AddDelimterToEnds As String = "",
                                                          Optional ByVal SkadStart As Integer = 0,
                                                          Optional ByVal Dlugosc As Integer = 0,
                                                          Optional ByVal EncloseNumber As Boolean = False) As String
        On Error Resume Next
        Dim Wynik As String = ""
        Dim I, J As Integer
        If EncloseNumber = True Then
            ' With Dlugosc above 0, only column 0 of rows SkadStart through Dlugosc is written,
            ' without row markers.
            If Dlugosc > 0 Then
                For I = SkadStart To Dlugosc
                    Wynik &= Delimiter & Bytesy(I, 0) & Delimiter
                Next
            Else
                For I = 0 To Bytesy.GetUpperBound(0)
                    For J = 0 To Bytesy.GetUpperBound(1)
                        Wynik &= Delimiter & Bytesy(I, J) & Delimiter
                    Next
                    ' Each row ends with a colon, the row separator ConvertStringTo2DimByteArray
                    ' expects. {{1, 2}, {3, 4}} with a comma becomes 1,2,:3,4,:, and the final
                    ' TrimEnd removes nothing because the string ends in a colon.
                    Wynik &= ":"
                Next
            End If
        Else
            If Dlugosc > 0 Then
                For I = SkadStart To Dlugosc
                    Wynik &= Bytesy(I, 0) & Delimiter
                Next
            Else
                For I = 0 To Bytesy.GetUpperBound(0)
                    For J = 0 To Bytesy.GetUpperBound(1)
                        Wynik &= Bytesy(I, J) & Delimiter
                    Next
                    Wynik &= ":"
                Next
            End If
        End If
        If AddDelimterToEnds > "" Then
            Wynik &= AddDelimterToEnds
        Else
            If EncloseNumber = False Then Wynik = Wynik.TrimEnd(Delimiter.ToCharArray)
        End If
        Return Wynik
    End Function

    ''' <summary>
    ''' With an empty input the result is a one-element array {0}. A new slot is added only when a
    ''' later piece is non-empty, so empty pieces between delimiters are skipped.
    ''' </summary>
    Public Shared Function ConvertStringToByteArray(ByVal Numery As String, ByVal Delimiter As String) As Byte()
        On Error Resume Next
        Dim SplitArray() As String
        Dim b() As Byte
        Dim j, a As Integer
        Dim DataStringa As String
        SplitArray = Split(Numery, Delimiter, , CompareMethod.Text)
        ReDim b(0)
        j = 0
        For a = 0 To SplitArray.Length - 1
            If SplitArray(a) > "" Then
                ' The piece is converted to Byte implicitly. A piece that can't convert (not
                ' numeric, or outside 0 to 255) raises, the slot stays 0, and so 1,x,3 gives {1,
                ' 0, 3}.
                b(j) = SplitArray(a)
                DataStringa = String.Join("", SplitArray, a + 1, SplitArray.Length - a - 1)
                If DataStringa IsNot Nothing Then
                    If DataStringa > "" Then
                        j = j + 1
                        ReDim Preserve b(j)
                    End If
                End If
                ' Reset before the next pass. After the last piece the rest is empty, so no extra
                ' slot is added.
                DataStringa = Nothing
            End If
        Next
        Return b
    End Function
    ''' <summary>
    ''' This reads the output of Convert2DimmByteArrayToNumbersString. For example, "1,2,:3,4,:"
    ''' split on ":" becomes {{1,2},{3,4}}. Numbers inside a row are split on NumbersDelimiter.
    ''' </summary>
    Public Shared Function ConvertStringTo2DimByteArray(ByVal Numery As String, ByVal NumbersDelimiter As String, ByVal PicksDelimiter As String) As Byte(,)
        On Error Resume Next
        Dim maxatrybutow As Integer
        Dim SplitArray() As String
        Dim b(,) As Byte
        ' These trims remove the trailing ":" and the delimiters that the 2D writer leaves at row
        ' ends. Without them, Split would yield an extra empty row.
        Numery = Replace(Numery, NumbersDelimiter & NumbersDelimiter, NumbersDelimiter)
        If (Numery.StartsWith(NumbersDelimiter)) Then Numery = Numery.TrimStart(NumbersDelimiter.ToCharArray)
        If (Numery.EndsWith(NumbersDelimiter)) Then Numery = Numery.TrimEnd(NumbersDelimiter.ToCharArray)
        ' The colon is trimmed literally, whatever PicksDelimiter is.
        If (Numery.EndsWith(":")) Then Numery = Numery.TrimEnd(":")
        If (Numery.EndsWith(NumbersDelimiter)) Then Numery = Numery.TrimEnd(NumbersDelimiter.ToCharArray)
        SplitArray = Split(Numery, PicksDelimiter, , CompareMethod.Text)
        maxatrybutow = 0
        ' This pass trims each row in place and finds the widest row. The fill loop relies on
        ' both: it splits the already trimmed rows and gives every row that width.
        For I As Integer = 0 To SplitArray.Length - 1
            If SplitArray(I).StartsWith(NumbersDelimiter) Then SplitArray(I) = SplitArray(I).TrimStart(NumbersDelimiter.ToCharArray)
            If SplitArray(I).EndsWith(NumbersDelimiter) Then SplitArray(I) = SplitArray(I).TrimEnd(NumbersDelimiter.ToCharArray)
            Dim patt As String() = Split(SplitArray(I), NumbersDelimiter)
            maxatrybutow = Math.Max(maxatrybutow, patt.Length)

        Next
        ReDim b(SplitArray.Length - 1, maxatrybutow - 1)
        For I As Integer = 0 To SplitArray.Length - 1
            Dim patt() As String = Split(SplitArray(I), NumbersDelimiter)
            For a As Integer = 0 To maxatrybutow - 1
                ' In a row shorter than the widest, patt(a) goes out of range, the assignment is
                ' skipped, and the cell stays 0. So 1,2,:3,: with comma and colon gives {{1, 2},
                ' {3, 0}}; non-numeric cells also stay 0.
                b(I, a) = patt(a)
            Next
        Next
        Return b
    End Function
    Public Shared Function ComparyByteArrays(ByVal Ary1() As Byte, ByVal Ary2() As Byte, ByVal Sortuj As Boolean) As Boolean
        On Error Resume Next
        'porownuje dwie tablice bajtow na zgodnosc(ID), jesli jest ID >> Sortuj = true
        'sortuje wtedy tablice na wskazanie tej z mniejsza sygnatura
        Dim f As Integer
        If Ary1.Length <> Ary2.Length Then Return False
        ' ByVal copies only the array reference, so with Sortuj True the caller's arrays come back
        ' sorted. The test then asks whether both hold the same bytes in any order, so {3, 1} and
        ' {1, 3} match.
        If Sortuj = True Then
            Array.Sort(Ary1)
            Array.Sort(Ary2)
        End If
        For f = 0 To Ary1.Length - 1
            If Ary1(f) <> Ary2(f) Then
                Return False
            End If
        Next
        Return True
    End Function

    Public Shared Function SqueezeWhiteSpaces(ByVal StrToSqueeze As String) As String
        On Error Resume Next
        Tempstring = StrToSqueeze
        ' \s also matches tabs and line breaks, so a space, a tab and a newline between two words
        ' all become one space.
        Tempstring = Regex.Replace(Tempstring, "\s{1,}", " ")
        Tempstring = Tempstring.Trim.Trim(Char.Parse(" "))
        Return Tempstring
    End Function

    Public Shared Function IsDateValid(ByVal datetm As DateTime) As Boolean
        On Error Resume Next
        ' IsDate returns True for any value already of type Date, so this overload returns True
        ' for every argument.
        Return IsDate(datetm)
    End Function

    Public Shared Function IsDateValid(ByVal dateStr As String) As Boolean
        On Error Resume Next
        ' Empty input returns False before IsDate is tried.
        If dateStr = vbNullString Or dateStr = "" Then Return False
        Return IsDate(dateStr)
    End Function

    ''' <summary>
    ''' This is a membership test that returns True at the first element equal to Value. If nothing
    ''' matches, the default False comes back, and a Value outside 0 to 255 can never match.
    ''' </summary>
    Public Shared Function FindDuplicateValueInArray(ByVal Numy() As Byte, ByVal Value As Integer) As Boolean
        On Error Resume Next
        Dim a As Integer
        For a = 0 To Numy.Length - 1
            If Numy(a) = Value Then Return True
        Next
    End Function

    Public Shared Function FindZeroValueInArray(ByVal Numy() As Byte, Optional ByVal ValueLower As Integer = -1,
                                          Optional ByVal ValueHigher As Integer = -1) As Boolean
        On Error Resume Next
        Dim L As Integer
        ' It returns False at the first element that is 0 or outside the inclusive bounds, and
        ' True otherwise, including for an empty array. A bound of -1 is ignored, so {3, 5} with
        ' bounds 1 and 4 fails on 5.
        For L = 0 To Numy.Length - 1
            If Numy(L) = 0 Then Return False
            If ValueLower > (-1) Then
                If Numy(L) < ValueLower Then Return False
            End If
            If ValueHigher > (-1) Then
                If Numy(L) > ValueHigher Then Return False
            End If
        Next
        Return True
    End Function

    Public Shared Function FindIfValuesFitInArray(ByVal Numy() As Byte, Optional ByVal ValueLower As Integer = -1,
                                          Optional ByVal ValueHigher As Integer = -1) As Boolean
        On Error Resume Next
        Dim L As Integer
        ' The bounds check is the same as in FindZeroValueInArray, but zeros pass, and with both
        ' bounds at -1 every array passes.
        For L = 0 To Numy.Length - 1
            If ValueLower > (-1) Then
                If Numy(L) < ValueLower Then Return False
            End If
            If ValueHigher > (-1) Then
                If Numy(L) > ValueHigher Then Return False
            End If
        Next
        Return True
    End Function

    Public Shared Function FindDuplicateValueInArray(ByVal Numy As ArrayList, ByVal Value As Integer) As Boolean
        On Error Resume Next
        ' Contains compares boxed values with Equals, so only elements stored as Integer can
        ' match; a Byte 5 in the list doesn't equal the Integer 5.
        Return Numy.Contains(Value)
    End Function

    Public Shared Function AnalizeNumbersCountInArray(ByVal Numy() As Byte) As SortedList
        On Error Resume Next
        ' SortedList keeps the distinct byte values in ascending order, each with its count, so
        ' {3, 1, 3} gives 1 once and 3 twice.
        Dim dicik As New SortedList
        Dim I As Integer
        For I = 0 To Numy.Length - 1
            If Not dicik.Contains(Numy(I)) Then
                dicik.Add(Numy(I), 1)
            Else
                Dim Count As Integer = dicik.Item(Numy(I))
                Count += 1
                dicik.Item(Numy(I)) = Count
            End If
        Next
        Return dicik
    End Function

    ''' <summary>
    ''' This is the only instance method here, so it needs a DataRoutines object. Each match is a
    ''' non-whitespace run followed by whitespace, or a final run, with leading whitespace folded
    ''' into the first match. So "  one two  three" counts 3 and an empty string 0, and Nothing
    ''' makes Regex.Matches throw.
    ''' </summary>
    Public Function WordsCount(ByVal value As String) As Integer
        Dim pattern As String = "(((^\s*)*\S+\s+)|(\S+))"

        Return Regex.Matches(value, pattern).Count
    End Function

End Class
