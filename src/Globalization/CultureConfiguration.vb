' Turns the process-wide Culture held in a shared field into .NET format objects and formatted
' strings. The culture must be assigned through CurrentCulture before any other member runs,
' because each of them dereferences it. Every call builds a fresh format object from a built-in
' base (en-US for dates and times, fi-FI for numbers) and overrides only the fields the chosen
' format needs. Nothing is cached, so a culture change applies from the next call on.
Namespace Globalization
    Public Class CultureConfiguration
        Private Shared g_Culture As Culture

#Region "Profile Properties"
        Public Shared Property CurrentCulture() As Culture
            Get
                Return g_Culture
            End Get
            Set(ByVal value As Culture)
                g_Culture = value
            End Set
        End Property

        Public Shared ReadOnly Property CurrentCultureInfo() As System.Globalization.CultureInfo
            Get
                'Set the default DateMask to the current language
                Dim objCultureInfo As New System.Globalization.CultureInfo("en-US")
                objCultureInfo.DateTimeFormat.DateSeparator = g_Culture.DateSeparator
                objCultureInfo.DateTimeFormat.DayNames = g_Culture.DayList
                objCultureInfo.DateTimeFormat.MonthNames = g_Culture.MonthList
                objCultureInfo.DateTimeFormat.AbbreviatedDayNames = g_Culture.AbbreviatedDayList
                objCultureInfo.DateTimeFormat.AbbreviatedMonthNames = g_Culture.AbbreviatedMonthList
                ' The abbreviated pattern is placed in LongDatePattern, so "D" formatting with
                ' this object yields the abbreviated form rather than the culture's
                ' LongDatePattern.
                objCultureInfo.DateTimeFormat.LongDatePattern = g_Culture.AbbreviatedDatePattern
                ' Genitive lists get the same names, so month names come out in the culture's
                ' language whichever form .NET picks.
                objCultureInfo.DateTimeFormat.MonthGenitiveNames = g_Culture.MonthList
                objCultureInfo.DateTimeFormat.AbbreviatedMonthGenitiveNames = g_Culture.AbbreviatedMonthList
                objCultureInfo.DateTimeFormat.ShortDatePattern = g_Culture.DatePattern
                objCultureInfo.DateTimeFormat.ShortTimePattern = g_Culture.Short12TimePattern
                Return objCultureInfo
            End Get
        End Property

        Public Shared ReadOnly Property CurrentDateTimeInfo() As System.Globalization.DateTimeFormatInfo
            Get
                ' A new DateTimeFormatInfo starts from invariant-culture settings, and only the
                ' listed fields are overridden, so its long date and long time patterns stay
                ' invariant.
                Dim objFormatInfo As New System.Globalization.DateTimeFormatInfo
                objFormatInfo.AbbreviatedDayNames = g_Culture.AbbreviatedDayList
                objFormatInfo.DayNames = g_Culture.DayList
                objFormatInfo.AbbreviatedMonthNames = g_Culture.AbbreviatedMonthList
                objFormatInfo.AbbreviatedMonthGenitiveNames = g_Culture.AbbreviatedMonthList
                objFormatInfo.MonthNames = g_Culture.MonthList
                objFormatInfo.MonthGenitiveNames = g_Culture.MonthList
                objFormatInfo.ShortDatePattern = g_Culture.DatePattern
                objFormatInfo.ShortTimePattern = g_Culture.Short12TimePattern
                objFormatInfo.DateSeparator = g_Culture.DateSeparator
                Return objFormatInfo
            End Get
        End Property
#End Region

#Region "Functions"
        ''' <summary>
        ''' Only separators, digits and symbol are replaced, so the currency and negative-number
        ''' patterns still come from fi-FI. With Bolivia values, 1234.5 as DecimalNumber gives
        ''' 1,234.50, and as Float gives 1234.50 because F applies no grouping.
        ''' </summary>
        Public Shared Function funGet_Number(ByVal p_decNumber As Decimal, _
                                          ByVal p_enuType As enuCultureNumberFormat, _
                                          Optional ByVal p_bitDecimalDigits As Byte = 2, _
                                          Optional ByVal p_strCurrencySymbol As String = "") As String
            Dim objCulture As New System.Globalization.CultureInfo("fi-FI")
            objCulture.NumberFormat.NumberGroupSeparator = g_Culture.GroupSeparator
            objCulture.NumberFormat.NumberDecimalSeparator = g_Culture.DecimalSeparator
            objCulture.NumberFormat.NumberDecimalDigits = p_bitDecimalDigits
            Select Case p_enuType
                Case enuCultureNumberFormat.Currency
                    ' An explicit symbol takes precedence, which CurrencyConverter relies on;
                    ' otherwise the culture's own symbol is used.
                    If p_strCurrencySymbol <> "" Then
                        objCulture.NumberFormat.CurrencySymbol = p_strCurrencySymbol
                    Else
                        objCulture.NumberFormat.CurrencySymbol = g_Culture.CurrencySymbol
                    End If
                    objCulture.NumberFormat.CurrencyDecimalDigits = p_bitDecimalDigits
                    objCulture.NumberFormat.CurrencyDecimalSeparator = g_Culture.DecimalSeparator
                    objCulture.NumberFormat.CurrencyGroupSeparator = g_Culture.GroupSeparator
                    Return String.Format(objCulture, "{0:C}", p_decNumber)
                Case enuCultureNumberFormat.DecimalNumber
                    Return String.Format(objCulture, "{0:N}", p_decNumber)
                Case enuCultureNumberFormat.Float
                    Return String.Format(objCulture, "{0:F}", p_decNumber)
                ' Any other enum value returns the number through VB's implicit conversion, so the
                ' culture's separators are not applied.
                Case Else
                    Return p_decNumber
            End Select
        End Function

        ''' <summary>
        ''' Full day and month names and the date separator are set for every case, while
        ''' abbreviated lists are set only where the chosen pattern may use ddd or MMM.
        ''' </summary>
        Public Shared Function funGet_Date(ByVal p_datDate As Date, ByVal p_enuType As enuCultureDateFormat) As String
            Dim objCultureInfo As New System.Globalization.CultureInfo("en-US")
            objCultureInfo.DateTimeFormat.DateSeparator = g_Culture.DateSeparator
            objCultureInfo.DateTimeFormat.DayNames = g_Culture.DayList
            objCultureInfo.DateTimeFormat.MonthNames = g_Culture.MonthList
            objCultureInfo.DateTimeFormat.MonthGenitiveNames = g_Culture.MonthList

            Select Case p_enuType
                Case enuCultureDateFormat.AbbreviatedDate
                    objCultureInfo.DateTimeFormat.AbbreviatedDayNames = g_Culture.AbbreviatedDayList
                    objCultureInfo.DateTimeFormat.AbbreviatedMonthNames = g_Culture.AbbreviatedMonthList
                    objCultureInfo.DateTimeFormat.AbbreviatedMonthGenitiveNames = g_Culture.AbbreviatedMonthList
                    ' AbbreviatedDate and FullDateTime both reuse the "D" specifier by loading
                    ' their own pattern into LongDatePattern. With Bolivia, FullDateTime output
                    ' therefore also carries hh:mm and an en-US AM or PM.
                    objCultureInfo.DateTimeFormat.LongDatePattern = g_Culture.AbbreviatedDatePattern
                    Return String.Format(objCultureInfo, "{0:D}", p_datDate)
                Case enuCultureDateFormat.LongDate
                    objCultureInfo.DateTimeFormat.LongDatePattern = g_Culture.LongDatePattern
                    Return String.Format(objCultureInfo, "{0:D}", p_datDate)
                Case enuCultureDateFormat.ShortDate
                    objCultureInfo.DateTimeFormat.ShortDatePattern = g_Culture.DatePattern
                    ' Lowercase "d" reads ShortDatePattern, which with Bolivia gives a two-digit
                    ' day, two-digit month and four-digit year joined by "/".
                    Return String.Format(objCultureInfo, "{0:d}", p_datDate)
                Case enuCultureDateFormat.FullDateTime
                    objCultureInfo.DateTimeFormat.AbbreviatedDayNames = g_Culture.AbbreviatedDayList
                    objCultureInfo.DateTimeFormat.AbbreviatedMonthNames = g_Culture.AbbreviatedMonthList
                    objCultureInfo.DateTimeFormat.AbbreviatedMonthGenitiveNames = g_Culture.AbbreviatedMonthList
                    objCultureInfo.DateTimeFormat.LongDatePattern = g_Culture.FullDatePattern
                    Return String.Format(objCultureInfo, "{0:D}", p_datDate)
                ' Unknown values return the Date through VB's implicit conversion, which formats
                ' with the thread's current culture rather than this one.
                Case Else
                    Return p_datDate
            End Select
        End Function

        ''' <summary>
        ''' Each time format is loaded into LongTimePattern and rendered with "T", so an unmatched
        ''' value leaves the en-US long time pattern in place.
        ''' </summary>
        Public Shared Function funGet_Time(ByVal p_datTime As Date, ByVal p_enuType As enuCultureTimeFormat) As String
            Dim objCultureInfo As New System.Globalization.CultureInfo("en-US")
            Select Case p_enuType
                Case enuCultureTimeFormat.LongTime
                    objCultureInfo.DateTimeFormat.LongTimePattern = g_Culture.LongTimePattern
                Case enuCultureTimeFormat.Short_12
                    ' With Bolivia's "hh:mm tt", an afternoon time of 14:05 renders as 02:05 PM.
                    objCultureInfo.DateTimeFormat.LongTimePattern = g_Culture.Short12TimePattern
                Case enuCultureTimeFormat.Short_24
                    objCultureInfo.DateTimeFormat.LongTimePattern = g_Culture.Short24TimePattern
            End Select
            Return String.Format(objCultureInfo, "{0:T}", p_datTime)
        End Function
#End Region
    End Class
End Namespace
