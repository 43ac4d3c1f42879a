Imports System.ComponentModel
Imports System.Globalization

Namespace PropertyGrid
    ''' <summary>
    ''' Konverter für Währungsformat im PropertyGrid.
    ''' </summary>
    Public Class CurrencyConverter : Inherits TypeConverter
        ''' <summary>
        ''' Prüft, ob der Eigentschaftswert als String da steht.
        ''' </summary>
        Public Overrides Function CanConvertFrom(context As ITypeDescriptorContext, sourceType As Type) As Boolean
            Return sourceType Is GetType(String)
        End Function

        ''' <summary>
        ''' Wandelt den Datentyp eines Eigentschaftswertes in den Zieltyp um.
        ''' </summary>
        Public Overrides Function ConvertFrom(ByVal context As ITypeDescriptorContext, ByVal culture As CultureInfo, ByVal value As Object) As Object
            Dim valAsDouble As Double

            ' Non-string input and text that does not parse both yield 0.0 rather than an error.
            ' Currency style accepts the symbol and group separators of the current culture, so
            ' ConvertTo output parses back.
            If TypeOf (value) Is String AndAlso Double.TryParse(value.ToString(), NumberStyles.Currency, Nothing, valAsDouble) Then
                Return valAsDouble
            Else
                Return 0.0
            End If
        End Function

        ''' <summary>
        ''' Wandelt den Datentyp eines Eigentschaftswertes in einen String um, der
        ''' als Wert im Grid angezeigt wird.
        ''' </summary>
        Public Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As CultureInfo, ByVal value As Object, ByVal destinationType As System.Type) As Object
            If destinationType Is GetType(String) AndAlso TypeOf (value) Is Double Then
                ' Uses the current-culture currency format, e.g. 1234.5 becomes 1.234,50 € under
                ' German settings.
                Return CType(value, Double).ToString("C")
            Else
                Return MyBase.ConvertTo(context, culture, value, destinationType)
            End If
        End Function
    End Class
End Namespace
