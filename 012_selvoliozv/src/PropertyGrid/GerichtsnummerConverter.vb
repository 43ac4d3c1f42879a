Imports System.ComponentModel
Imports selvolio.zv.Gericht

Namespace PropertyGrid

''' <summary>
''' Konverter für Gerichtsnummer im Propery Grid
''' </summary>
Public Class GerichtsnummerConverter
    Inherits TypeConverter

    'Maximaler Wert der Gerichtsnummer ergibt sich aus 8-stelliger Gericthskennung und 3-stelliger Aktenzeichennummer
    Private Const maxWertGerichtsnummer As ULong = 99999999999

    ''' <summary>
    ''' The same message is used for both format and overflow errors.
    ''' </summary>
    Private Const errorMessage As String = "Falsches Format der Gerichtsnummer, zulässig ist lediglich ein maximal 11-stelliger Zahlenwert."

    Public Overrides Function CanConvertFrom(context As ITypeDescriptorContext, sourceType As Type) As Boolean
        Return sourceType Is GetType(String)
    End Function

    ''' <summary>
    ''' Konvertiert den Wert in einen gültigen Wert der Gerichtsnummer.
    ''' Wirft Exceptions in folgenden Fällen:
    ''' 1. Der konvertierte Wert der Gerichtsnummer entspriicht nicht dem Format der Gerichtsnummerkonstanten (siehe <see cref="Global.System.FormatException"/>
    ''' 2. Die Prüfziffer der Gerichtsnummer ist falsch (siehe <see cref="Global.System.Data.EvaluateException"/>
    ''' 3. Der konvertierte Werte übersteigt das Format der Gerichtsnummerkosntante (siehe <see cref="Global.System.OverflowException"/>)
    ''' </summary>
    ''' <param name="context"></param>
    ''' <param name="culture"></param>
    ''' <param name="value"></param>
    ''' <returns>Die konvertierte Gerichtsnummer oder String.Empty im Falle des Wertes '0'</returns>
    Public Overrides Function ConvertFrom(context As ITypeDescriptorContext, culture As System.Globalization.CultureInfo, value As Object) As Object
        If TypeOf value Is String Then
            Dim num As ULong
            ' Spaces are removed, then Val reads the leading numeric part, e.g. "123 456 789 01"
            ' becomes "12345678901". Val also drops leading zeros and stops at the first
            ' non-digit.
            Dim valText = Val(Replace(value.ToString, " ", String.Empty)).ToString

            ' Exactly eleven digits are required. An input with a leading zero loses it in Val and
            ' is rejected here, and so is 0.
            If valText.Length <> 11 OrElse Not IsNumeric(valText) Then
                Throw New FormatException(errorMessage)
            End If

            If UInt64.TryParse(valText, System.Globalization.NumberStyles.AllowLeadingWhite Or System.Globalization.NumberStyles.AllowTrailingWhite, Nothing, num) Then
                ' The check digit is tested before the range. The correct digit is added to the
                ' message only when the calculation returns a non-negative value.
                If Not GerichteManager.PrüfeGerichtsnummer(num.ToString) Then
                    Dim rightDigit = GerichteManager.BerechnePrüfzifferFürGerichtsnummer(num.ToString)
                    Throw New EvaluateException("Falsche Prüfziffer am Ende der Gerichtsnummer" & If(rightDigit > -1, ", der richtige Wert wäre " & rightDigit.ToString, ""))
                End If

                If num > maxWertGerichtsnummer Then
                    Throw New OverflowException(errorMessage)
                End If

                If num > 0 Then
                    ' Always zero-padded to eleven digits.
                    Return String.Format("{0:00000000000}", num)
                Else
                    Return String.Empty
                End If
            Else
                Throw New FormatException(errorMessage)
            End If

        Else
            Return MyBase.ConvertFrom(context, culture, value)
        End If
    End Function


    ''' <summary>
    ''' Konvertiert den Wert in ein gültiges Gerichtsnummernformat. 
    ''' Wirft <see cref="Global.System.OverflowException"/>, wenn Gerichtsnummer größer als maximal zulässiger Wert (<see cref="maxWertGerichtsnummer"/>).
    ''' </summary>
    ''' <param name="context"></param>
    ''' <param name="culture"></param>
    ''' <param name="value">Der zu konvertierende Wert</param>
    ''' <param name="destinationType"></param>
    ''' <returns>Der konvertierte Wert</returns>
    Public Overrides Function ConvertTo(context As ITypeDescriptorContext, culture As System.Globalization.CultureInfo, value As Object, destinationType As Type) As Object
        ' Only ULong values are formatted here. 0 becomes an empty string so an unset number shows
        ' blank, and 1234 becomes "00000001234".
        If destinationType Is GetType(String) AndAlso TypeOf value Is ULong Then
            Dim val = UInt64.Parse(value.ToString)

            If val > maxWertGerichtsnummer Then
                Throw New OverflowException(errorMessage)
            End If

            If val < 1 Then
                Return String.Empty
            Else
                Return String.Format("{0:00000000000}", value)
            End If
        Else
            Return MyBase.ConvertTo(context, culture, value, destinationType)
        End If
    End Function

End Class
End Namespace
