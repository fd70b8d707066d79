Namespace Globalization

	''' <summary>
	''' Byte-backed like the date format enum; values must fit 0 to 255.
	''' </summary>
	Public Enum enuCultureNumberFormat As Byte
		DecimalNumber = 0
		Currency = 1
		Float = 2
	End Enum

End Namespace
