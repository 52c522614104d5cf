' Stand-in for the maker's library MyExtensionsTools, which can't be had: only what the controls use.
Imports System.Globalization

Namespace MyExtensionsTools

    Public Module ExtenNum

        ''' <summary> The whole number in the text; 0 when blank or not a whole number </summary>
        Public Function ToMyInteger(ByVal parText As String) As Integer
            Dim intValue As Integer
            Integer.TryParse(parText, NumberStyles.Number, CultureInfo.InvariantCulture, intValue)
            Return intValue
        End Function

        ''' <summary> The number in the text, group separators allowed; 0 when blank or not a number </summary>
        Public Function ToMyDouble(ByVal parText As String) As Double
            Dim dblValue As Double
            Double.TryParse(parText, NumberStyles.Number, CultureInfo.InvariantCulture, dblValue)
            Return dblValue
        End Function

        ''' <summary> The number with group separators and its own decimals ("1234.5" gives "1,234.5") </summary>
        Public Function ToMyNumberFormat(ByVal parText As String) As String
            Dim decValue As Decimal
            If Not Decimal.TryParse(parText, NumberStyles.Number, CultureInfo.InvariantCulture, decValue) Then Return parText
            Dim intDecimals As Integer = (Decimal.GetBits(decValue)(3) >> 16) And &HFF
            Return decValue.ToString("N" & intDecimals, CultureInfo.InvariantCulture)
        End Function

    End Module

End Namespace
