' Converts date strings between orders of day, month and year, and applies a chosen culture to the
' current thread so that dates use a slash separator. SetSoftwareCulture maps a language name to a
' country. SetGlobalization(String) then finds a specific culture for that country through
' GetCurrentCountryFormat, adjusts its date patterns, installs it on the current thread and stores
' it in Options.SoftCulture. UpdateDateZeros and CompareShortDatePatterns read the thread's
' current culture, so their results depend on which culture was set last. Most members use On
' Error Resume Next, so a failing statement is skipped rather than raised.
Option Compare Text
Option Explicit On
Option Strict Off
Imports System.Globalization
Imports System.Threading
Imports System.Windows.Forms

Public Class WorldLocalization
    ''' <summary>
    ''' Each value names the order of the three slash-separated fields in a date string, read from
    ''' left to right.
    ''' </summary>
    Enum DateMyFormats
        Y_M_D
        Y_D_M
        M_D_Y
        M_Y_D
        D_M_Y
        D_Y_M
    End Enum
    ''' <summary>
    ''' The constructor fills this for each instance, and none of the shared methods read it.
    ''' </summary>
    Public Countries() As String
    Sub New()
        Countries = New String() {"Afghanistan", "Albania", "Algeria", "Andorra", "Angola", "Antigua", "Argentina", _
        "Armenia", "Australia", "Austria", "Azerbaijan", "Bahamas", "Bahrain", "Bangladesh", "Barbados", "Belarus", _
        "Belgium", "Belize", "Benin", "Bhutan", "Bolivia", "Bosnia Herzegovina", "Botswana", "Brazil", "Brunei", "Bulgaria", _
        "Burkina", "Burundi", "Cambodia", "Cameroon", "Canada", "Cape Verde", "Central African Rep", "Chad", "Chile", _
        "China", "Colombia", "Comoros", "Congo", "Congo Democratic Rep", "Costa Rica", "Croatia", "Cuba", "Cyprus", _
        "Czech Republic", "Denmark", "Djibouti", "Dominica", "Dominican Republic", "East Timor", "Ecuador", "Egypt", _
        "El Salvador", "Equatorial Guinea", "Eritrea", "Estonia", "Ethiopia", "Fiji", "Finland", "France", "Gabon", _
        "Gambia", "Georgia", "Germany", "Ghana", "Greece", "Grenada", "Guatemala", "Guinea", "Guinea-Bissau", "Guyana", _
        "Haiti", "Honduras", "Hungary", "Iceland", "India", "Indonesia", "Iran", "Iraq", "Ireland Republic", "Israel", _
        "Italy", "Ivory Coast", "Jamaica", "Japan", "Jordan", "Kazakhstan", "Kenya", "Kiribati", "Korea North", _
        "Korea South", "Kosovo", "Kuwait", "Kyrgyzstan", "Laos", "Latvia", "Lebanon", "Lesotho", "Liberia", "Libya", _
        "Liechtenstein", "Lithuania", "Luxembourg", "Macedonia", "Madagascar", "Malawi", "Malaysia", "Maldives", "Mali", _
        "Malta", "Marshall Islands", "Mauritania", "Mauritius", "Mexico", "Micronesia", "Moldova", "Monaco", "Mongolia", _
        "Montenegro", "Morocco", "Mozambique", "Myanmar Burma", "Namibia", "Nauru", "Nepal", "Netherlands", _
        "New Zealand", "Nicaragua", "Niger", "Nigeria", "Norway", "Oman", "Pakistan", "Palau", "Panama", _
        "Papua New Guinea", "Paraguay", "Peru", "Philippines", "Poland", "Portugal", "Qatar", "Romania", _
        "Russian Federation", "Rwanda", "St Kitts & Nevis", "St Lucia", "Saint Vincent & the Grenadines", "Samoa", _
        "San Marino", "Sao Tome & Principe", "Saudi Arabia", "Senegal", "Serbia", "Seychelles", "Sierra Leone", _
        "Singapore", "Slovakia", "Slovenia", "Solomon Islands", "Somalia", "South Africa", "Spain", "Sri Lanka", _
        "Sudan", "Suriname", "Swaziland", "Sweden", "Switzerland", "Syria", "Taiwan", "Tajikistan", "Tanzania", _
        "Thailand", "Togo", "Tonga", "Trinidad & Tobago", "Tunisia", "Turkey", "Turkmenistan", "Tuvalu", "Uganda", _
        "Ukraine", "United Arab Emirates", "United Kingdom", "United States", "Uruguay", "Uzbekistan", "Vanuatu", _
        "Vatican City", "Venezuela", "Vietnam", "Yemen", "Zambia", "Zimbabwe"}
    End Sub
    ''' <summary>
    ''' Splits DateSource on "/", assigns the parts to year, month and day according to CvtFrom,
    ''' then joins them in the CvtTo order; for example "A/B/C" converted from D_M_Y to Y_M_D gives
    ''' "C/B/A".
    ''' </summary>
    Shared Function ConvertStringDataFormats(ByVal DateSource As String, ByVal CvtFrom As DateMyFormats, ByVal CvtTo As DateMyFormats, ByVal UpdateZeros As Boolean) As String
        On Error Resume Next
        Dim Arg1() As String = Split(DateSource, "/", , CompareMethod.Text)
        Dim Arg2 As String
        Dim NewYear, NewMonth, NewDay As String
        NewYear = ""
        NewMonth = ""
        NewDay = ""
        Arg2 = ""
        ' With fewer than three parts, an out-of-range index raises an error that Resume Next
        ' skips, so the missing field stays empty and the result still has both slashes.
        Select Case CvtFrom
            Case DateMyFormats.Y_M_D
                NewYear = Arg1(0)
                NewMonth = Arg1(1)
                NewDay = Arg1(2)
            Case DateMyFormats.Y_D_M
                NewYear = Arg1(0)
                NewMonth = Arg1(2)
                NewDay = Arg1(1)
            Case DateMyFormats.M_D_Y
                NewYear = Arg1(2)
                NewMonth = Arg1(0)
                NewDay = Arg1(1)
            Case DateMyFormats.M_Y_D
                NewYear = Arg1(1)
                NewMonth = Arg1(0)
                NewDay = Arg1(2)
            Case DateMyFormats.D_M_Y
                NewYear = Arg1(2)
                NewMonth = Arg1(1)
                NewDay = Arg1(0)
            Case DateMyFormats.D_Y_M
                NewYear = Arg1(1)
                NewMonth = Arg1(2)
                NewDay = Arg1(0)
        End Select
        Select Case CvtTo
            Case DateMyFormats.Y_M_D
                Arg2 = NewYear & "/" & NewMonth & "/" & NewDay
            Case DateMyFormats.Y_D_M
                Arg2 = NewYear & "/" & NewDay & "/" & NewMonth
            Case DateMyFormats.M_D_Y
                Arg2 = NewMonth & "/" & NewDay & "/" & NewYear
            Case DateMyFormats.M_Y_D
                Arg2 = NewMonth & "/" & NewYear & "/" & NewDay
            Case DateMyFormats.D_M_Y
                Arg2 = NewDay & "/" & NewMonth & "/" & NewYear
            Case DateMyFormats.D_Y_M
                Arg2 = NewDay & "/" & NewYear & "/" & NewMonth
        End Select
        ' With UpdateZeros, the rebuilt string is parsed again by CDate under the current culture
        ' and then formatted with padding, so the output follows that culture's short date order
        ' rather than CvtTo.
        If UpdateZeros = True Then Arg2 = UpdateDateZeros(Arg2)
        ConvertStringDataFormats = Arg2
    End Function
    ''' <summary>
    ''' Returns the first specific culture whose region English name matches Kountry, ignoring case,
    ''' or Nothing when no region matches. For "United States", a current culture of that region
    ''' is returned as it is.
    ''' </summary>
    Shared Function GetCurrentCountryFormat(ByVal Kountry As String) As Globalization.CultureInfo
        On Error Resume Next
        If GetCurrentCountry(My.Application.Culture) = "United States" And Kountry = "United States" Then
            GetCurrentCountryFormat = My.Application.Culture
            Exit Function
        End If
        Dim lFoundCulture As System.Globalization.CultureInfo
        Dim lRI As RegionInfo
        Dim lCultures() As CultureInfo
        lCultures = Globalization.CultureInfo.GetCultures(CultureTypes.SpecificCultures)
        ' Scans every specific culture and returns the first one whose region English name equals
        ' Kountry, ignoring case, so cultures that share a region are chosen in GetCultures order.
        For Each lFoundCulture In lCultures
            lRI = New RegionInfo(lFoundCulture.Name)
            If LCase(lRI.EnglishName) = LCase(Kountry) Then
                Return lFoundCulture
            End If
        Next
        GetCurrentCountryFormat = Nothing
    End Function
    ''' <summary>
    ''' GetCurrentCountryFormat uses this to test whether the application culture already belongs to
    ''' the requested country.
    ''' </summary>
    Shared Function GetCurrentCountry(ByVal Kulture As System.Globalization.CultureInfo) As String
        On Error Resume Next
        Dim RI As RegionInfo = New RegionInfo(Kulture.Name)
        Return RI.EnglishName
    End Function
    Shared Function UpdateDateZeros(ByVal vDate As String) As String
        UpdateDateZeros = UpdateDateZeros(CDate(vDate))
    End Function
    ''' <summary>
    ''' Produces the current culture's short date with a two-digit day and month and "/" as the
    ''' separator.
    ''' </summary>
    Shared Function UpdateDateZeros(ByVal vDate As Date) As String
        On Error Resume Next
        Dim ShortDate As String
        ShortDate = vDate.ToShortDateString()
        ' A fully padded dd/MM/yyyy string is ten characters long, so a shorter one means some
        ' part is unpadded; for example day 5 becomes "05" by taking the right two characters of
        ' "0" & 5.
        If ShortDate.Length < 10 Then
            Dim strDay As String = Microsoft.VisualBasic.Right$("0" & DatePart(DateInterval.Day, vDate), 2)
            Dim strMonth As String = Microsoft.VisualBasic.Right$("0" & DatePart(DateInterval.Month, vDate), 2)
            Dim strYear As String = DatePart(DateInterval.Year, vDate)
            Dim strPattern As String
            strPattern = Threading.Thread.CurrentThread.CurrentCulture.DateTimeFormat.ShortDatePattern
            ' When the formatted date has no "/", the culture's own separator in the pattern is
            ' replaced by "/" first, so the rebuilt string uses slashes.
            If InStr(ShortDate, "/") = 0 Then
                strPattern = System.Text.RegularExpressions.Regex.Replace( _
                strPattern, System.Text.RegularExpressions.Regex.Escape(Threading.Thread.CurrentThread.CurrentCulture.DateTimeFormat.DateSeparator), "/")
            End If
            ' Each run of two or more m, d or y letters collapses to one lowercase letter, which
            ' leaves single placeholders in the culture's field order for the replacements below.
            strPattern = System.Text.RegularExpressions.Regex.Replace( _
            strPattern, "m{2,}", "m", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            strPattern = System.Text.RegularExpressions.Regex.Replace( _
            strPattern, "d{2,}", "d", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            strPattern = System.Text.RegularExpressions.Regex.Replace( _
            strPattern, "y{2,}", "y", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            ' The day, month and year placeholders are replaced in turn by the padded values; the
            ' inserted digits contain no letters, so a later replacement cannot alter them.
            ShortDate = Replace(strPattern, "d", strDay)
            ShortDate = Replace(ShortDate, "m", strMonth)
            ShortDate = Replace(ShortDate, "y", strYear)
        ElseIf InStr(ShortDate, "/") = 0 Then
            ShortDate = System.Text.RegularExpressions.Regex.Replace( _
                ShortDate, System.Text.RegularExpressions.Regex.Escape(System.Threading.Thread.CurrentThread.CurrentCulture.DateTimeFormat.DateSeparator), "/")
        End If
        UpdateDateZeros = ShortDate
    End Function
    ''' <summary>
    ''' Reports whether two short date patterns have the same field order once separators and runs
    ''' of letters are normalised; for example "dd/MM/yyyy" becomes "dmy", and "d/M/yyyy" becomes
    ''' "d/M/y" and then "dmy", so the two match.
    ''' </summary>
    Shared Function CompareShortDatePatterns(ByVal FirstPattern As String, ByVal SecondPattern As String) As Boolean
        On Error Resume Next
        If InStr(FirstPattern, "/") = 0 Then
            FirstPattern = System.Text.RegularExpressions.Regex.Replace( _
            FirstPattern, System.Text.RegularExpressions.Regex.Escape(Threading.Thread.CurrentThread.CurrentCulture.DateTimeFormat.DateSeparator), "/")
        End If

        If InStr(SecondPattern, "/") = 0 Then
            SecondPattern = System.Text.RegularExpressions.Regex.Replace( _
            SecondPattern, System.Text.RegularExpressions.Regex.Escape(Threading.Thread.CurrentThread.CurrentCulture.DateTimeFormat.DateSeparator), "/")
        End If

        FirstPattern = System.Text.RegularExpressions.Regex.Replace( _
        FirstPattern, "m{2,}", "m", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
        FirstPattern = System.Text.RegularExpressions.Regex.Replace( _
        FirstPattern, "d{2,}", "d", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
        FirstPattern = System.Text.RegularExpressions.Regex.Replace( _
        FirstPattern, "y{2,}", "y", System.Text.RegularExpressions.RegexOptions.IgnoreCase)

        SecondPattern = System.Text.RegularExpressions.Regex.Replace( _
        SecondPattern, "m{2,}", "m", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
        SecondPattern = System.Text.RegularExpressions.Regex.Replace( _
        SecondPattern, "d{2,}", "d", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
        SecondPattern = System.Text.RegularExpressions.Regex.Replace( _
        SecondPattern, "y{2,}", "y", System.Text.RegularExpressions.RegexOptions.IgnoreCase)

        ' Once the slashes are removed, SecondPattern is used as a regular expression searched
        ' within FirstPattern, so a shorter order such as "dm" also matches "dmy".
        FirstPattern = LCase(Replace(FirstPattern, "/", ""))
        SecondPattern = LCase(Replace(SecondPattern, "/", ""))

        CompareShortDatePatterns = System.Text.RegularExpressions.Regex.IsMatch(FirstPattern, _
            SecondPattern, System.Text.RegularExpressions.RegexOptions.IgnoreCase)
    End Function
    ''' <summary>
    ''' Sets the given culture as both the formatting culture and the UI culture of the current
    ''' thread.
    ''' </summary>
    Shared Sub SetGlobalization(ByVal Kulture As System.Globalization.CultureInfo)
        On Error Resume Next
        System.Threading.Thread.CurrentThread.CurrentCulture = Kulture
        System.Threading.Thread.CurrentThread.CurrentUICulture = Kulture
        System.Threading.Thread.CurrentThread.CurrentCulture.DateTimeFormat = System.Threading.Thread.CurrentThread.CurrentCulture.DateTimeFormat
    End Sub
    ''' <summary>
    ''' Sets only the formatting culture, to the installed UI culture, and leaves the thread's UI
    ''' culture as it was.
    ''' </summary>
    Shared Sub SetGlobalization(ByVal UseSystem As Boolean)
        On Error Resume Next
        Dim Kulture As System.Globalization.CultureInfo = System.Globalization.CultureInfo.InstalledUICulture
        System.Threading.Thread.CurrentThread.CurrentCulture = Kulture
        System.Threading.Thread.CurrentThread.CurrentCulture.DateTimeFormat = System.Threading.Thread.CurrentThread.CurrentCulture.DateTimeFormat
    End Sub
    ''' <summary>
    ''' Resolves Country to a culture, forces "/" date separators and a fixed long date pattern,
    ''' then installs the result on the thread and records it in Options.SoftCulture.
    ''' </summary>
    Shared Sub SetGlobalization(ByVal Country As String)
        On Error Resume Next
        Dim Kulture As Globalization.CultureInfo = GetCurrentCountryFormat(Country)
        ' The date format is changed below, which a read-only culture rejects, so a writable
        ' culture is substituted.
        If Kulture Is Nothing Or Kulture.IsReadOnly Then
            ' China is mapped to zh-HK, and any other country here falls back to a writable copy
            ' of the installed UI culture.
            Select Case Country
                Case "China"
                    Kulture = New Globalization.CultureInfo("zh-HK")
                Case Else
                    Kulture = CType(System.Globalization.CultureInfo.InstalledUICulture.Clone(), Globalization.CultureInfo)
            End Select
        Else
            ' The Canadian cultures fr-CA and iu-Cans-CA are replaced by en-CA, and every other
            ' matched culture is kept.
            Select Case Kulture.Name
                Case "fr-CA", "iu-Cans-CA"
                    Kulture = New Globalization.CultureInfo("en-CA")
            End Select
        End If
        ' Dot and dash separators in the short date pattern are rewritten to match the new
        ' separator; for example "dd.MM.yyyy" becomes "dd/MM/yyyy".
        Kulture.DateTimeFormat.DateSeparator = "/"
        Kulture.DateTimeFormat.ShortDatePattern = Replace(Kulture.DateTimeFormat.ShortDatePattern, ".", "/")
        Kulture.DateTimeFormat.ShortDatePattern = Replace(Kulture.DateTimeFormat.ShortDatePattern, "-", "/")
        ' Every country gets this same long date pattern, whatever its culture would normally use.
        Kulture.DateTimeFormat.LongDatePattern = "dddd, dd MMMM yyyy"
        System.Threading.Thread.CurrentThread.CurrentCulture = Kulture
        System.Threading.Thread.CurrentThread.CurrentCulture.DateTimeFormat = System.Threading.Thread.CurrentThread.CurrentCulture.DateTimeFormat
        ' Stores the same culture object that has just been set on the thread.
        Options.SoftCulture = Kulture
    End Sub
    ''' <summary>
    ''' Records the language in Helper.MyLang, sets the culture of the matching country and loads
    ''' the font setting named for that language from the general font options.
    ''' </summary>
    Shared Sub SetSoftwareCulture(ByVal Language As String)
        On Error Resume Next
        Helper.MyLang = Language
        ' Option Compare Text makes these string cases case-insensitive, and an unknown language
        ' gets United States and GridFont, the same as English.
        Select Case Helper.MyLang
            Case "English"
                SetGlobalization("United States")
                Options.GetFont("Options\GeneralFont", "GridFont", True)
            Case "French"
                SetGlobalization("France")
                Options.GetFont("Options\GeneralFont", "FrenchFont", True)
            Case "German"
                SetGlobalization("Germany")
                Options.GetFont("Options\GeneralFont", "GermanFont", True)
            Case "Spanish"
                SetGlobalization("Spain")
                Options.GetFont("Options\GeneralFont", "SpanishFont", True)
            Case "Portuguese"
                SetGlobalization("Portugal")
                Options.GetFont("Options\GeneralFont", "PortugueseFont", True)
            Case "Italian"
                SetGlobalization("Italy")
                Options.GetFont("Options\GeneralFont", "ItalianFont", True)
            Case "Danish"
                SetGlobalization("Denmark")
                Options.GetFont("Options\GeneralFont", "DanishFont", True)
            Case "Korean"
                SetGlobalization("Korea")
                Options.GetFont("Options\GeneralFont", "KoreanFont", True)
            Case "Swedish"
                SetGlobalization("Sweden")
                Options.GetFont("Options\GeneralFont", "SwedishFont", True)
            Case "Japanese"
                SetGlobalization("Japan")
                Options.GetFont("Options\GeneralFont", "JapaneseFont", True)
            Case "Norwegian"
                SetGlobalization("Norway")
                Options.GetFont("Options\GeneralFont", "NorwegianFont", True)
            Case "Polish"
                SetGlobalization("Poland")
                Options.GetFont("Options\GeneralFont", "PolishFont", True)
            Case "Chinese Simplified"
                SetGlobalization("China")
                Options.GetFont("Options\GeneralFont", "ChineseSimplifiedFont", True)
            Case "Chinese Traditional"
                SetGlobalization("")
                Options.GetFont("Options\GeneralFont", "ChineseTraditionalFont", True)
            Case Else
                SetGlobalization("United States")
                Options.GetFont("Options\GeneralFont", "GridFont", True)
        End Select
    End Sub
    ''' <summary>
    ''' Returns the thread's current formatting culture, which the SetGlobalization overloads set.
    ''' </summary>
    Shared Function GetSoftwareCulture() As System.Globalization.CultureInfo
        On Error Resume Next
        Return System.Threading.Thread.CurrentThread.CurrentCulture
    End Function
End Class
