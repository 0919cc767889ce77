''' <summary>
''' Pins down the text, version and byte-array helpers of DataRoutines by calling them with fixed
''' inputs and comparing against the expected strings, numbers and arrays. Only WordsCount needs an
''' instance; every other call goes to a shared member. Round trips check that the number-string
''' converters read back exactly what they write, including custom separators, enclosed numbers and
''' the ":" row marker of the two-dimensional form. Edge cases covered include missing markers,
''' empty input, shorter rows, version strings with a different number of parts, and non-numeric
''' versions.
''' </summary>
Public Class DataRoutinesTests

    <Fact>
    Public Sub TextBetweenMarkers()
        Assert.Equal("cd", DataRoutines.StrBetweenPositions("ab""cd""ef", 3, 7))
        ' The quotes around the value are dropped, and the text after the end marker is ignored.
        Assert.Equal("val", DataRoutines.BetweenChars("key=""val"";rest", "key=", ";"))
        ' The Included form keeps both markers, and the spaces outside them are not part of the
        ' result.
        Assert.Equal("[x]", DataRoutines.BetweenCharsIncluded("a  [x]   b", "[", "]"))
        ' When both markers are the same character, the end is its next occurrence after the
        ' start.
        Assert.Equal("|hi|", DataRoutines.BetweenCharsIncluded("say |hi| now", "|", "|"))
        Assert.Equal("val", DataRoutines.BetweenCharsAsFound("key=val;", "key=", ";"))
        ' Every run of spaces, tabs and line breaks becomes one space, and the ends are trimmed.
        Assert.Equal("a b", DataRoutines.SqueezeWhiteSpaces("  a " & vbTab & vbCrLf & " b "))
        ' A missing start marker gives "" rather than Nothing.
        Assert.Equal("", DataRoutines.BetweenChars("no marker here", "key=", ";"))
    End Sub

    <Fact>
    Public Sub BetweenQuotesCharsFindsTheEntryWithoutRegardToCase()
        ' The marker is matched without regard to case, and the value is taken from inside the
        ' quotes that follow it.
        Assert.Equal("Bob", DataRoutines.BetweenQuotesChars("id=1 name=""Bob"" x", "name="))
        Assert.Equal("Bob", DataRoutines.BetweenQuotesChars("id=1 NAME=""Bob"" x", "name="))
        Assert.Equal("", DataRoutines.BetweenQuotesChars("id=1", "name="))
    End Sub

    <Fact>
    Public Sub WordsCountCountsWhiteSpaceSeparatedWords()
        Dim routines As New DataRoutines
        Assert.Equal(3, routines.WordsCount("one two three"))
        ' Leading, trailing and repeated white space add no empty words.
        Assert.Equal(2, routines.WordsCount("  one" & vbTab & "two  "))
        Assert.Equal(0, routines.WordsCount(""))
    End Sub

    <Fact>
    Public Sub VersionCompare()
        Assert.Equal(1S, DataRoutines.VersionDataCompare("1.2.3.4", "1.2.3.2"))
        Assert.Equal(-1S, DataRoutines.VersionDataCompare("1.0.41.0", "15.0.41.2"))
        Assert.Equal(0S, DataRoutines.VersionDataCompare("2.0", "2.0"))
        ' With equal leading parts, the version with fewer parts is the smaller one.
        Assert.Equal(-1S, DataRoutines.VersionDataCompare("1.2", "1.2.0"))
        ' A part that is not a number makes the comparison come out 0.
        Assert.Equal(0S, DataRoutines.VersionDataCompare("x.y", "1.0"))
    End Sub

    <Fact>
    Public Sub BytesToNumberStringsAndBack()
        Assert.Equal("Hi", DataRoutines.EncodeByteArrayToString(New Byte() {72, 105}))
        ' Start index 1 and count 2 take the last two of the three bytes.
        Assert.Equal("i!", DataRoutines.EncodeByteArrayToString(New Byte() {72, 105, 33}, 1, 2))
        Dim line As String = DataRoutines.ConvertByteArrayToNumbersString(New Byte() {1, 20, 255})
        Assert.Equal("1 20 255", line)
        Assert.Equal(New Byte() {1, 20, 255}, DataRoutines.ConvertStringToByteArray(line, " "))
        ' EncloseNumber puts the separator on both sides of every number, so neighbours show
        ' doubled quotes, and the reader splits that form back.
        Assert.Equal("'1''2''3'", DataRoutines.ConvertByteArrayToNumbersString(New Byte() {1, 2, 3}, "'", EncloseNumber:=True))
        Assert.Equal(New Byte() {1, 2, 3}, DataRoutines.ConvertStringToByteArray("'1''2''3'", "'"))
        ' SkadStart 1 and Dlugosc 3 take the elements at indexes 1 to 3.
        Assert.Equal("2 3 4", DataRoutines.ConvertByteArrayToNumbersString(New Byte() {1, 2, 3, 4, 5}, SkadStart:=1, Dlugosc:=3))

        Dim grid As String = DataRoutines.Convert2DimmByteArrayToNumbersString(New Byte(,) {{1, 2}, {3, 4}}, ",")
        ' Every number is followed by the separator, and every row ends with ":".
        Assert.Equal("1,2,:3,4,:", grid)
        Assert.Equal(New Byte(,) {{1, 2}, {3, 4}}, DataRoutines.ConvertStringTo2DimByteArray(grid, ",", ":"))
        ' With no separator given, the numbers are written with spaces, so " " is passed when
        ' reading back.
        grid = DataRoutines.Convert2DimmByteArrayToNumbersString(New Byte(,) {{1, 2}, {3, 4}})
        Assert.Equal(New Byte(,) {{1, 2}, {3, 4}}, DataRoutines.ConvertStringTo2DimByteArray(grid, " ", ":"))
    End Sub

    <Fact>
    Public Sub ShorterRowsOfATwoDimensionalStringLeaveZeros()
        ' The array is as wide as the longest row, and the missing cells of shorter rows stay 0.
        Assert.Equal(New Byte(,) {{1, 2, 3}, {4, 0, 0}}, DataRoutines.ConvertStringTo2DimByteArray("1,2,3,:4,:", ",", ":"))
    End Sub

    <Fact>
    Public Sub ByteArrayChecks()
        ' With True the order is ignored. Arrays of different length never match, even when
        ' ignoring order.
        Assert.True(DataRoutines.ComparyByteArrays(New Byte() {3, 1, 2}, New Byte() {1, 2, 3}, True))
        Assert.False(DataRoutines.ComparyByteArrays(New Byte() {3, 1, 2}, New Byte() {1, 2, 3}, False))
        Assert.False(DataRoutines.ComparyByteArrays(New Byte() {1, 2}, New Byte() {1, 2, 3}, True))
        Assert.True(DataRoutines.FindDuplicateValueInArray(New Byte() {4, 9}, 9))
        Assert.False(DataRoutines.FindDuplicateValueInArray(New Byte() {4, 9}, 5))
        Assert.True(DataRoutines.FindDuplicateValueInArray(New ArrayList From {4, 9}, 9))
        Assert.False(DataRoutines.FindZeroValueInArray(New Byte() {4, 0}))
        Assert.False(DataRoutines.FindZeroValueInArray(New Byte() {4, 9}, 5))
        Assert.True(DataRoutines.FindZeroValueInArray(New Byte() {4, 9}, 4, 9))
        ' True only when every element lies within the bounds, both ends included, so 7 against an
        ' upper bound of 6 fails.
        Assert.True(DataRoutines.FindIfValuesFitInArray(New Byte() {0, 6}, -1, 6))
        Assert.False(DataRoutines.FindIfValuesFitInArray(New Byte() {5, 7}, 5, 6))
        ' Keys are the distinct bytes in ascending order, and each value is how often that byte
        ' occurs, as an Integer.
        Dim counts As SortedList = DataRoutines.AnalizeNumbersCountInArray(New Byte() {5, 3, 5})
        Assert.Equal(New Object() {CByte(3), CByte(5)}, counts.Keys.Cast(Of Object).ToArray())
        Assert.Equal(New Object() {1, 2}, counts.Values.Cast(Of Object).ToArray())
    End Sub
End Class
