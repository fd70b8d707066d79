Namespace Globalization
    ''' <summary>
    ''' Fills the inherited Culture fields with US English day and month names, date and time
    ''' patterns and number separators, and adds no members of its own.
    ''' </summary>
    Public NotInheritable Class USA
        Inherits Culture

        Public Sub New()
            ' With "-" as separator, the "/" in DatePattern prints as "-", so short dates come out
            ' as MM-dd-yyyy. Names keep the array lengths DateTimeFormatInfo requires and print in
            ' the given case.
            g_strDateSeparator = "-"
            Me.g_arrCalendarDayList = New String() {"su", "mo", "tu", "we", "th", "fr", "sa"}
            Me.g_arrDayList = New String() {"Sunday", "Monday", "Tuesday", "Wednesday", "Thursday", "Friday", "Saturday"}
            Me.g_arrAbbreviatedDayList = New String() {"sun", "mon", "tue", "wed", "thu", "fri", "sat"}
            Me.g_arrMonthList = New String() {"January", "February", "March", "April", "May", "June", "July", "August", "September", "October", "November", "December", "-"}
            Me.g_arrAbbreviatedMonthList = New String() {"jan", "feb", "mar", "apr", "may", "jun", "jul", "aug", "sep", "oct", "nov", "dec", "-"}
            g_strDatePattern = "MM/dd/yyyy"
            g_strLongDatePattern = "dddd, MMMM dd, yyyy"
            g_strAbbreviatedDatePattern = "ddd, MMM dd, yyyy"
            ' Pairs the short date with the 12-hour short time, since hh with tt counts hours 01
            ' to 12 plus an AM/PM marker.
            g_strFullDatePattern = "MM/dd/yyyy hh:mm tt"
            g_strLongTimePattern = "hh:mm:ss tt"
            g_strShort12TimePattern = "hh:mm tt"
            ' HH counts hours 00 to 23, so half past two in the afternoon prints as 14:30 with no
            ' marker.
            g_strShort24TimePattern = "HH:mm"
            g_strDecimalSeparator = "."
            g_strGroupSeparator = ","
            g_strCurrencySymbol = "USd"
            ' The Rad patterns write the dash as a literal, so they print MM-dd-yyyy whatever
            ' g_strDateSeparator holds.
            g_strRadDateTimePattern = "MM-dd-yyyy hh:mm tt"
            g_strRadDatePattern = "MM-dd-yyyy"
        End Sub
    End Class
End Namespace
