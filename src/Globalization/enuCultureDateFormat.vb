Namespace Globalization

	''' <summary>
	''' Byte-backed, so each member value must stay within 0 to 255.
	''' </summary>
	Public Enum enuCultureDateFormat As Byte
		ShortDate = 0
		LongDate = 1
		AbbreviatedDate = 2
		FullDateTime = 3
	End Enum

End Namespace
