Imports SytaTra.Helper.Globalization
Imports Xunit

Public Class GlobalizationTests
    ''' <summary>
    ''' Day and month differ (5 and 3), so short dates show which comes first. Hour 14 shows the
    ''' 12-hour and 24-hour forms apart.
    ''' </summary>
    Private Shared ReadOnly g_datSample As New Date(2026, 3, 5, 14, 7, 9)

    <Fact>
    Public Sub NumbersFollowTheCultureAndTheDigitsAsked()
        ' CurrentCulture is shared, so each test sets it first rather than rely on the order tests
        ' run in.
        CultureConfiguration.CurrentCulture = New Bolivia()
        ' The Bolivia culture groups with commas, uses a point for decimals, shows two digits by
        ' default and puts the symbol after the number.
        Assert.Equal("1,234,567.50 Bs.", CultureConfiguration.funGet_Number(1234567.5D, enuCultureNumberFormat.Currency))
        ' The optional digit count and symbol override the culture's own: three digits and "$".
        Assert.Equal("1,234,567.500 $", CultureConfiguration.funGet_Number(1234567.5D, enuCultureNumberFormat.Currency, 3, "$"))
        ' Float drops grouping but keeps the asked digits.
        Assert.Equal("1234567.500", CultureConfiguration.funGet_Number(1234567.5D, enuCultureNumberFormat.Float, 3))
    End Sub

    <Fact>
    Public Sub ACultureReadsTheXmlThatCommonWritesForIt()
        ' The XML that Common writes for Bolivia must rebuild a culture that formats dates and
        ' numbers the same as Bolivia itself.
        CultureConfiguration.CurrentCulture = New Culture(SytaTra.Helper.Utils.Common.funGet_XMLString(New Bolivia()))
        Assert.Equal("Jueves 05 de Marzo de 2026", CultureConfiguration.funGet_Date(g_datSample, enuCultureDateFormat.LongDate))
        Assert.Equal("1,234,567.50 Bs.", CultureConfiguration.funGet_Number(1234567.5D, enuCultureNumberFormat.Currency))

        ' The XML gives only a few elements. DateSeparator is present but empty, and the test
        ' expects it to be read as Nothing.
        Dim objCulture As New Culture("<Culture><DecimalSeparator>,</DecimalSeparator><GroupSeparator>.</GroupSeparator><CurrencySymbol>EUR</CurrencySymbol><DateSeparator /></Culture>")
        CultureConfiguration.CurrentCulture = objCulture
        ' The swapped separators give 1.234.567,50, and the symbol comes after the number.
        Assert.Equal("1.234.567,50 EUR", CultureConfiguration.funGet_Number(1234567.5D, enuCultureNumberFormat.Currency))
        Assert.Null(objCulture.DateSeparator)
    End Sub

    <Fact>
    Public Sub DecimalNumberHonoursTheDigits()
        CultureConfiguration.CurrentCulture = New Bolivia()
        ' DecimalNumber groups like Currency but adds no symbol. Without a digit count it gives
        ' two digits.
        Assert.Equal("1,234,567.500", CultureConfiguration.funGet_Number(1234567.5D, enuCultureNumberFormat.DecimalNumber, 3))
        Assert.Equal("1,234,567.50", CultureConfiguration.funGet_Number(1234567.5D, enuCultureNumberFormat.DecimalNumber))
    End Sub

    <Fact>
    Public Sub DatesAndTimesFollowTheCulture()
        CultureConfiguration.CurrentCulture = New Bolivia()
        Assert.Equal("05/03/2026", CultureConfiguration.funGet_Date(g_datSample, enuCultureDateFormat.ShortDate))
        Assert.Equal("Jue 05 de Mar de 2026", CultureConfiguration.funGet_Date(g_datSample, enuCultureDateFormat.AbbreviatedDate))
        ' At 14:07:09 the 12-hour forms show 02 PM, LongTime keeps the seconds, and Short_24 keeps
        ' 14.
        Assert.Equal("02:07:09 PM", CultureConfiguration.funGet_Time(g_datSample, enuCultureTimeFormat.LongTime))
        Assert.Equal("02:07 PM", CultureConfiguration.funGet_Time(g_datSample, enuCultureTimeFormat.Short_12))
        Assert.Equal("14:07", CultureConfiguration.funGet_Time(g_datSample, enuCultureTimeFormat.Short_24))
        CultureConfiguration.CurrentCulture = New USA()
        ' The USA culture puts the month first and uses a hyphen.
        Assert.Equal("03-05-2026", CultureConfiguration.funGet_Date(g_datSample, enuCultureDateFormat.ShortDate))
    End Sub

    <Fact>
    Public Sub BolivianLongDatesUseSpanishMonthNames()
        CultureConfiguration.CurrentCulture = New Bolivia()
        Assert.Equal("Jueves 05 de Marzo de 2026", CultureConfiguration.funGet_Date(g_datSample, enuCultureDateFormat.LongDate))
        ' The standard "D" pattern taken from CurrentDateTimeInfo has its own layout, with a comma
        ' and no "de", apart from funGet_Date's LongDate.
        Assert.Equal("Viernes, 09 Enero 2026", New Date(2026, 1, 9).ToString("D", CultureConfiguration.CurrentDateTimeInfo))
    End Sub

    <Fact>
    Public Sub UsaFullDateTimeIsMonthFirst()
        CultureConfiguration.CurrentCulture = New USA()
        ' FullDateTime here is the short date followed by the 12-hour short time.
        Assert.Equal("03-05-2026 02:07 PM", CultureConfiguration.funGet_Date(g_datSample, enuCultureDateFormat.FullDateTime))
    End Sub

    <Fact>
    Public Sub ShortDateParsesBackAndCultureInfoPrintsIt()
        CultureConfiguration.CurrentCulture = New Bolivia()
        Dim strDate = CultureConfiguration.funGet_Date(g_datSample, enuCultureDateFormat.ShortDate)
        ' Parsing the short date with the same DateTimeInfo must give back the same day. The "d"
        ' pattern through CurrentCultureInfo must print the same text.
        Assert.Equal(g_datSample.Date, Date.Parse(strDate, CultureConfiguration.CurrentDateTimeInfo))
        Assert.Equal(strDate, g_datSample.ToString("d", CultureConfiguration.CurrentCultureInfo))
    End Sub

    <Fact>
    Public Sub CultureFilledThroughItsPropertiesFormats()
        ' A culture filled through its properties, with no XML, must format just like one read
        ' from XML.
        CultureConfiguration.CurrentCulture = New Culture() With {.DecimalSeparator = ",", .GroupSeparator = ".", .CurrencySymbol = "EUR"}
        Assert.Equal("1.234.567,50 EUR", CultureConfiguration.funGet_Number(1234567.5D, enuCultureNumberFormat.Currency))
    End Sub

    <Fact>
    Public Sub FormattingWithoutACultureThrows()
        CultureConfiguration.CurrentCulture = Nothing
        ' With no culture set, formatting is expected to fail with NullReferenceException, not to
        ' fall back to a default.
        Assert.Throws(Of NullReferenceException)(Function() CultureConfiguration.funGet_Number(1D, enuCultureNumberFormat.Currency))
    End Sub

    <Fact>
    Public Sub ConverterAppliesTheRateOnlyToUsd()
        CultureConfiguration.CurrentCulture = New Bolivia()
        ' TipoCambio is shared, so the old rate is saved and put back in Finally even when an
        ' assertion fails.
        Dim decRate = CurrencyConverter.TipoCambio
        Try
            CurrencyConverter.TipoCambio = 0.5D
            ' With a rate of 0.5, 100 becomes 50.00 in the "USd." format, while funGet_BS leaves
            ' 100 as it is.
            Assert.Equal("50.00 USd.", CurrencyConverter.funGet_USD(100D))
            Assert.Equal("100.00 Bs.", CurrencyConverter.funGet_BS(100D))
        Finally
            CurrencyConverter.TipoCambio = decRate
        End Try
    End Sub
End Class
