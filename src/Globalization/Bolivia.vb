' Supplies one Culture preset: its constructor fills every inherited date, time and number field
' with Spanish day and month names, day-first patterns, dot decimals, comma grouping and the Bs.
' symbol.
Namespace Globalization
    Public NotInheritable Class Bolivia
        Inherits Culture

        Public Sub New()
            g_strDateSeparator = "/"
            Me.g_arrCalendarDayList = New String() {"Dom", "Lun", "Mar", "Mie", "Jue", "Vie", "Sab"}
            Me.g_arrDayList = New String() {"Domingo", "Lunes", "Martes", "Miercoles", "Jueves", "Viernes", "Sabado"}
            Me.g_arrAbbreviatedDayList = New String() {"Dom", "Lun", "Mar", "Mie", "Jue", "Vie", "Sab"}
            ' The thirteenth "-" entry is needed because DateTimeFormatInfo, which
            ' CultureConfiguration loads these lists into, only accepts month arrays of 13 names.
            Me.g_arrMonthList = New String() {"Enero", "Febrero", "Marzo", "Abril", "Mayo", "Junio", "Julio", "Agosto", "Septiembre", "Octubre", "Noviembre", "Diciembre", "-"}
            Me.g_arrAbbreviatedMonthList = New String() {"Ene", "Feb", "Mar", "Abr", "May", "Jun", "Jul", "Ago", "Sep", "Oct", "Nov", "Dic", "-"}
            g_strDatePattern = "dd/MM/yyyy"
            ' The backslash keeps the d of "de" literal, so the output reads day name, two-digit
            ' day, de, month name, de, four-digit year.
            g_strLongDatePattern = "dddd dd \de MMMM \de yyyy"
            g_strAbbreviatedDatePattern = "ddd dd \de MMM \de yyyy"
            g_strFullDatePattern = "dd/MM/yyyy hh:mm tt"
            g_strLongTimePattern = "hh:mm:ss tt"
            g_strShort12TimePattern = "hh:mm tt"
            g_strShort24TimePattern = "HH:mm"
            g_strDecimalSeparator = "."
            g_strGroupSeparator = ","
            g_strCurrencySymbol = "Bs."
            g_strRadDateTimePattern = "dd/MM/yyyy hh:mm tt"
            g_strRadDatePattern = "dd/MM/yyyy"
        End Sub
    End Class
End Namespace
