Imports System.Globalization
Imports System.Threading
Imports Microsoft.Win32

Public Class CultureTests
    Implements IDisposable

    ''' <summary>
    ''' Captured when xUnit builds the instance for a test and restored in Dispose, because
    ''' SetSoftwareCulture and SetGlobalization change the thread culture and the shared font.
    ''' </summary>
    Private ReadOnly SavedCulture As CultureInfo = Thread.CurrentThread.CurrentCulture
    Private ReadOnly SavedFont As Font = Options.SoftFont

    Public Sub Dispose() Implements IDisposable.Dispose
        Thread.CurrentThread.CurrentCulture = SavedCulture
        Thread.CurrentThread.CurrentUICulture = SavedCulture
        Options.SoftFont = SavedFont
    End Sub

    <Fact>
    Public Sub SetSoftwareCultureSetsLanguageCultureAndFont()
        ' A unique program name gives a fresh registry key, which the Finally block deletes.
        Helper.SoftName = "CultureTest" & Guid.NewGuid().ToString("N")
        Try
            ' SetSoftwareCulture reads the font from Options\GeneralFont under the value named
            ' after the language plus "Font". The 12pt size is checked below.
            Reg.SetValue(True, "Options\GeneralFont", "GermanFont", "DejaVu Sans, 12pt")
            WorldLocalization.SetSoftwareCulture("German")
            Assert.Equal("German", Helper.MyLang)
            Assert.Equal("de-DE", WorldLocalization.GetSoftwareCulture().Name)
            ' German gets "/" and dd/MM/yyyy rather than the de-DE default "dd.MM.yyyy", and the
            ' same object becomes Options.SoftCulture.
            Assert.Equal("/", WorldLocalization.GetSoftwareCulture().DateTimeFormat.DateSeparator)
            Assert.Equal("dd/MM/yyyy", WorldLocalization.GetSoftwareCulture().DateTimeFormat.ShortDatePattern)
            Assert.Same(WorldLocalization.GetSoftwareCulture(), Options.SoftCulture)
            Assert.Equal(12.0F, Options.SoftFont.SizeInPoints)

            ' An unknown language falls back to en-US, but the font chosen before stays, still
            ' 12pt.
            WorldLocalization.SetSoftwareCulture("Klingon")
            Assert.Equal("en-US", Options.SoftCulture.Name)
            Assert.Equal(12.0F, Options.SoftFont.SizeInPoints)
        Finally
            Registry.CurrentUser.DeleteSubKeyTree("SOFTWARE\Ixvonix Software\" & Helper.SoftName, False)
        End Try
    End Sub

    <Fact>
    Public Sub UnitedStatesKeepsTheCurrentUsCultureOrAWritableSubstitute()
        Thread.CurrentThread.CurrentCulture = New CultureInfo("en-US")
        ' A writable en-US current culture is handed back as the same instance, not a copy.
        Assert.Same(Thread.CurrentThread.CurrentCulture, WorldLocalization.GetCurrentCountryFormat("United States"))
        ' A read-only current culture, as the system's own is, gets a culture that takes the "/" format.
        Thread.CurrentThread.CurrentCulture = CultureInfo.ReadOnly(New CultureInfo("en-US"))
        ' A read-only culture cannot take the "/" format, so a writable one replaces it and also
        ' becomes the thread culture.
        WorldLocalization.SetGlobalization("United States")
        Assert.False(Options.SoftCulture.IsReadOnly)
        Assert.Same(Options.SoftCulture, Thread.CurrentThread.CurrentCulture)
    End Sub

    <Fact>
    Public Sub CountryAndCultureRoundTrip()
        ' Country lookup ignores case ("germany" finds Germany), and an unknown name gives Nothing
        ' rather than throwing.
        Assert.Equal("Germany", WorldLocalization.GetCurrentCountry(WorldLocalization.GetCurrentCountryFormat("germany")))
        Assert.Equal("France", WorldLocalization.GetCurrentCountry(New CultureInfo("fr-FR")))
        Assert.Null(WorldLocalization.GetCurrentCountryFormat("Atlantis"))
        Assert.Contains("Zimbabwe", New WorldLocalization().Countries)
        Assert.Contains("Brunei", New WorldLocalization().Countries)
    End Sub

    <Fact>
    Public Sub FindsDatesInText()
        WorldLocalization.SetGlobalization("United Kingdom")
        ' The date is found even when letters touch it on both sides, and text without a date
        ' gives "" rather than Nothing.
        Assert.Equal("12/05/2021", DataRoutines.FindDateInString("Invoice 12/05/2021 paid"))
        Assert.Equal("12/05/2021", DataRoutines.FindDateInString("id12/05/2021x"))
        Assert.Equal("", DataRoutines.FindDateInString("no date in here"))
        Assert.True(DataRoutines.IsDateValid("31/12/2021"))
        ' With United Kingdom the order is day/month, so month 31 makes 12/31/2021 invalid, and ""
        ' is invalid as well.
        Assert.False(DataRoutines.IsDateValid("12/31/2021"))
        Assert.False(DataRoutines.IsDateValid(""))
        Assert.True(DataRoutines.IsDateValid(New Date(2021, 12, 31)))

        WorldLocalization.SetGlobalization("Japan")
        ' Japan puts the year first, so the search follows the active culture's pattern.
        Assert.Equal("2021/05/12", DataRoutines.FindDateInString("id2021/05/12x"))
    End Sub
End Class
