Namespace Globalization
	''' <summary>
	''' Unlike the date and number format enums, this one is Integer-backed.
	''' </summary>
	Public Enum enuCultureTimeFormat
		LongTime = 0
		Short_24 = 1
		Short_12 = 2
	End Enum
End Namespace
