' Holds one culture's date, time and number formatting settings as protected fields behind plain
' read/write properties. A subclass such as Bolivia fills the fields in its constructor, and
' CultureConfiguration reads them when it builds .NET format objects. A second constructor fills
' the same properties from XML by reflection, matching each public property name to a child
' element of the root. The parameterless constructor leaves every field Nothing until a subclass
' or caller sets it. Because reflection drives the XML load, any public String or String()
' property added here is read from a same-named element with no further change.
Namespace Globalization
    Public Class Culture
#Region "Date Variables"
        Protected g_strDateSeparator As String
        Protected g_arrCalendarDayList() As String
        Protected g_arrDayList() As String
        Protected g_arrAbbreviatedDayList() As String
        ''' <summary>
        ''' Month arrays must hold 13 entries and day arrays 7 by the time they reach
        ''' DateTimeFormatInfo, otherwise the format objects built in CultureConfiguration throw.
        ''' </summary>
        Protected g_arrMonthList() As String
        Protected g_arrAbbreviatedMonthList() As String
        ''' <summary>
        ''' Patterns are .NET custom date/time format strings, and at format time "/" and ":" in
        ''' them are replaced by the target object's DateSeparator and TimeSeparator.
        ''' </summary>
        Protected g_strDatePattern As String
        Protected g_strLongDatePattern As String
        Protected g_strAbbreviatedDatePattern As String
        Protected g_strFullDatePattern As String
        Protected g_strLongTimePattern As String
        ''' <summary>
        ''' Short12 patterns use hh and tt, and with the en-US base that CultureConfiguration
        ''' formats through, tt renders as AM or PM.
        ''' </summary>
        Protected g_strShort12TimePattern As String
        Protected g_strShort24TimePattern As String
#End Region

#Region "Culture Variables"
        ''' <summary>
        ''' funGet_Number copies the decimal and group separators into both the number and the
        ''' currency settings, so one pair serves both kinds of output.
        ''' </summary>
        Protected g_strDecimalSeparator As String
        Protected g_strGroupSeparator As String
        Protected g_strCurrencySymbol As String
#End Region

        Protected g_strRadDateTimePattern As String
        Protected g_strRadDatePattern As String

        Public Property RadDatePattern() As String
            Get
                Return g_strRadDatePattern
            End Get
            Set(ByVal value As String)
                g_strRadDatePattern = value
            End Set
        End Property

        Public Property RadDateTimePattern() As String
            Get
                Return g_strRadDateTimePattern
            End Get
            Set(ByVal value As String)
                g_strRadDateTimePattern = value
            End Set
        End Property

#Region "Date Time Methods"

        Public Property Short24TimePattern() As String
            Get
                Return g_strShort24TimePattern
            End Get
            Set(ByVal value As String)
                g_strShort24TimePattern = value
            End Set
        End Property

        Public Property Short12TimePattern() As String
            Get
                Return g_strShort12TimePattern
            End Get
            Set(ByVal value As String)
                g_strShort12TimePattern = value
            End Set
        End Property

        Public Property LongTimePattern() As String
            Get
                Return g_strLongTimePattern
            End Get
            Set(ByVal value As String)
                g_strLongTimePattern = value
            End Set
        End Property

        Public Property FullDatePattern() As String
            Get
                Return g_strFullDatePattern
            End Get
            Set(ByVal value As String)
                g_strFullDatePattern = value
            End Set
        End Property

        Public Property DatePattern() As String
            Get
                Return g_strDatePattern
            End Get
            Set(ByVal value As String)
                g_strDatePattern = value
            End Set
        End Property

        Public Property LongDatePattern() As String
            Get
                Return g_strLongDatePattern
            End Get
            Set(ByVal value As String)
                g_strLongDatePattern = value
            End Set
        End Property

        Public Property AbbreviatedDatePattern() As String
            Get
                Return g_strAbbreviatedDatePattern
            End Get
            Set(ByVal value As String)
                g_strAbbreviatedDatePattern = value
            End Set
        End Property

        Public Property DateSeparator() As String
            Get
                Return g_strDateSeparator
            End Get
            Set(ByVal value As String)
                g_strDateSeparator = value
            End Set
        End Property

        ''' <summary>
        ''' Array properties store and return the array itself, so a caller that edits an element of
        ''' a returned array changes this culture for everyone using it.
        ''' </summary>
        Public Property AbbreviatedDayList() As String()
            Get
                Return g_arrAbbreviatedDayList
            End Get
            Set(ByVal value As String())
                g_arrAbbreviatedDayList = value
            End Set
        End Property

        Public Property CalendarDayList() As String()
            Get
                Return g_arrCalendarDayList
            End Get
            Set(ByVal value As String())
                g_arrCalendarDayList = value
            End Set
        End Property

        Public Property DayList() As String()
            Get
                Return g_arrDayList
            End Get
            Set(ByVal value As String())
                g_arrDayList = value
            End Set
        End Property

        Public Property AbbreviatedMonthList() As String()
            Get
                Return g_arrAbbreviatedMonthList
            End Get
            Set(ByVal value As String())
                g_arrAbbreviatedMonthList = value
            End Set
        End Property

        Public Property MonthList() As String()
            Get
                Return g_arrMonthList
            End Get
            Set(ByVal value As String())
                g_arrMonthList = value
            End Set
        End Property
#End Region

#Region "Culture Information"

        Public Property DecimalSeparator() As String
            Get
                Return g_strDecimalSeparator
            End Get
            Set(ByVal value As String)
                g_strDecimalSeparator = value
            End Set
        End Property

        Public Property GroupSeparator() As String
            Get
                Return g_strGroupSeparator
            End Get
            Set(ByVal value As String)
                g_strGroupSeparator = value
            End Set
        End Property

        Public Property CurrencySymbol() As String
            Get
                Return g_strCurrencySymbol
            End Get
            Set(ByVal value As String)
                g_strCurrencySymbol = value
            End Set
        End Property
#End Region

        ''' <summary>
        ''' Reads the XML that Utils.Common.funGet_XMLString writes for a culture: one element per
        ''' property under the root, with String() lists separated by spaces. A missing or empty
        ''' element leaves its field Nothing.
        ''' </summary>
        Public Sub New(ByVal p_strXMLCultureConfiguration As String)
            ' LoadXml throws XmlException on malformed input, so a bad configuration string fails
            ' construction outright.
            Dim _xmlDocument As New Xml.XmlDocument
            _xmlDocument.LoadXml(p_strXMLCultureConfiguration)

            ' Me.GetType gives the runtime type, so for a subclass its own public properties are
            ' matched as well as those declared in Culture.
            For Each _propertyInfo As Reflection.PropertyInfo In Me.GetType.GetProperties
                ' The XmlNode indexer returns the first child element of the root with that exact
                ' name, or Nothing. XML names are case-sensitive, so element names must match
                ' property names letter for letter.
                Dim _xmlNode As Xml.XmlElement = _xmlDocument.DocumentElement(_propertyInfo.Name)
                If Not _xmlNode Is Nothing AndAlso _xmlNode.InnerText.Length > 0 Then
                    ' List values are split on single spaces, so a name containing a space cannot
                    ' round-trip and doubled spaces produce empty entries; for example "Ene Feb"
                    ' becomes two entries.
                    If _propertyInfo.PropertyType Is GetType(String()) Then
                        _propertyInfo.SetValue(Me, _xmlNode.InnerText.Split(" "c), Nothing)
                    Else
                        ' Every other property receives the raw text, and SetValue needs the
                        ' property type to accept a String, which holds for each property declared
                        ' in Culture.
                        _propertyInfo.SetValue(Me, _xmlNode.InnerText, Nothing)
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' Leaves every field Nothing; Bolivia assigns them all in its own constructor.
        ''' </summary>
        Public Sub New()
        End Sub

    End Class


End Namespace
