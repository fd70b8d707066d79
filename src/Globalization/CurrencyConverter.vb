' Formats amounts as currency with two configurable symbols through
' CultureConfiguration.funGet_Number, which takes its separators from
' CultureConfiguration.CurrentCulture, so that must be set first.
Namespace Globalization
    Public NotInheritable Class CurrencyConverter
        Private Shared g_decTipoCambio As Decimal
        Private Shared g_strUsdSymbol As String
        Private Shared g_strBsSymbol As String

        Public Shared Property UsdSymbol() As String
            Get
                Return g_strUsdSymbol
            End Get
            Set(ByVal value As String)
                g_strUsdSymbol = value
            End Set
        End Property

        Public Shared Property BsSymbol() As String
            Get
                Return g_strBsSymbol
            End Get
            Set(ByVal value As String)
                g_strBsSymbol = value
            End Set
        End Property

        Public Shared Property TipoCambio() As Decimal
            Get
                Return g_decTipoCambio
            End Get
            Set(ByVal value As Decimal)
                g_decTipoCambio = value
            End Set
        End Property

        Public Shared Function funGet_USD(ByVal p_Value As Decimal, _
                                          Optional ByVal p_bitDecimalDigits As Byte = 2) As String
            ' Multiplies by TipoCambio before formatting; with TipoCambio 0.5, funGet_USD(10)
            ' formats 5.00 with the USd. symbol.
            Return CultureConfiguration.funGet_Number(g_decTipoCambio * p_Value, enuCultureNumberFormat.Currency, p_bitDecimalDigits, g_strUsdSymbol)
        End Function

        Public Shared Function funGet_BS(ByVal p_Value As Decimal, _
                                         Optional ByVal p_bitDecimalDigits As Byte = 2) As String
            ' Passes the value unchanged, so TipoCambio affects only funGet_USD.
            Return CultureConfiguration.funGet_Number(p_Value, enuCultureNumberFormat.Currency, p_bitDecimalDigits, g_strBsSymbol)
        End Function

        ''' <summary>
        ''' Runs before any member is first used, so TipoCambio is 1 and funGet_USD leaves amounts
        ''' unscaled until a caller sets it.
        ''' </summary>
        Shared Sub New()
            g_strBsSymbol = "Bs."
            g_strUsdSymbol = "USd."
            g_decTipoCambio = 1
        End Sub
    End Class
End Namespace
