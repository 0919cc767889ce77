Imports System.Globalization
Imports System.Threading

Public Class DateStringsTests

    <Fact>
    Public Sub DateStrings()
        ' Saved and restored in Finally, because the test changes the thread culture and later
        ' tests would see it.
        Dim saved As CultureInfo = Thread.CurrentThread.CurrentCulture
        Try
            Thread.CurrentThread.CurrentCulture = New CultureInfo("en-US")
            ' Fields are split on "/" and rearranged from day-month-year into year-month-day.
            Assert.Equal("2023/12/25", WorldLocalization.ConvertStringDataFormats("25/12/2023", WorldLocalization.DateMyFormats.D_M_Y, WorldLocalization.DateMyFormats.Y_M_D, False))
            ' With True, single digits are padded, so day 5 and month 3 become 03/05/2024 in
            ' month-day-year order.
            Assert.Equal("03/05/2024", WorldLocalization.ConvertStringDataFormats("5/3/2024", WorldLocalization.DateMyFormats.D_M_Y, WorldLocalization.DateMyFormats.M_D_Y, True))
            ' A Date is written with two-digit fields and "/", in the current culture's order:
            ' month first for en-US.
            Assert.Equal("03/05/2024", WorldLocalization.UpdateDateZeros(New Date(2024, 3, 5)))
            ' A string that is already padded comes back unchanged.
            Assert.Equal("12/25/2023", WorldLocalization.UpdateDateZeros("12/25/2023"))
            ' Only the order of the fields counts, not their digit counts or the separator.
            Assert.True(WorldLocalization.CompareShortDatePatterns("dd/MM/yyyy", "d/M/yy"))
            Assert.False(WorldLocalization.CompareShortDatePatterns("M/d/yyyy", "dd/MM/yyyy"))

            ' A "." separator is text, not a pattern that matches every character.
            Thread.CurrentThread.CurrentCulture = New CultureInfo("de-DE")
            ' de-DE puts the day first, so the same date gives 05/03/2024.
            Assert.Equal("05/03/2024", WorldLocalization.UpdateDateZeros(New Date(2024, 3, 5)))
            Assert.True(WorldLocalization.CompareShortDatePatterns("dd.MM.yyyy", "d/M/yy"))
            Thread.CurrentThread.CurrentCulture = New CultureInfo("fi-FI")
            Assert.Equal("05/03/2024", WorldLocalization.UpdateDateZeros(New Date(2024, 3, 5)))
        Finally
            Thread.CurrentThread.CurrentCulture = saved
        End Try
    End Sub

    <Fact>
    Public Sub DateStringWithTooFewFieldsLeavesThemEmpty()
        ' Only one field is present, so it fills the day, and the month and year come out empty
        ' around it.
        Assert.Equal("/5/", WorldLocalization.ConvertStringDataFormats("5", WorldLocalization.DateMyFormats.D_M_Y, WorldLocalization.DateMyFormats.M_D_Y, False))
    End Sub
End Class
