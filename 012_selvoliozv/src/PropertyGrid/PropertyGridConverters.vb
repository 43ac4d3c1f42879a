' Three type converters for the grid: one maps Zinsart values to German labels, one maps
' one-letter interest codes to labels, and one shows doubles as percentages. Each accepts only
' strings from the grid. The first two, given text they do not recognise, defer to TypeConverter's
' base ConvertFrom, which throws a NotSupportedException.
Imports System.ComponentModel
Imports System.Globalization
Imports Selvolio.ZV.Core

Namespace PropertyGrid
  ''' <summary>
  ''' Konverter für die Zinskennung im PropertyGrid.
  ''' </summary>
  ''' 
  ''' <remarks>
  ''' Der Konverter wird im Kontext Zinssätze (BearbeiterZinsen) und 
  ''' Nebenforderungen verwendet und ordnet den enumerierten Wert der Zinskennung
  ''' einen Text zu, der dann im Grid angezeigt wird.
  ''' </remarks>
  ''' 
  Public Class ZinskennungsConverter : Inherits TypeConverter
    ''' <summary>
    ''' These labels are the only texts ConvertFrom accepts. Matching compares the whole text, so
    ''' the grid must hand back exactly the label that ConvertTo produced.
    ''' </summary>
    Private ReadOnly FestzinsPaString As String = "Fester Zinssatz p.a."
    Private ReadOnly FestzinsPmString As String = "Fester Zinssatz p.m."
    Private ReadOnly PromilleTageszinsString As String = "Promille Tageszins"
    Private ReadOnly BasiszinsString As String = "Basiszins"
    Private ReadOnly KorrentzinsString As String = "Korrentzins"
    Private ReadOnly SonderzinsString As String = "Sonderzins"
    Private ReadOnly UnverzinslichString As String = "unverzinslich"

    Public Overrides Function CanConvertFrom(context As System.ComponentModel.ITypeDescriptorContext, sourceType As System.Type) As Boolean
      Return sourceType Is GetType(String)
    End Function

    Public Overrides Function ConvertFrom(context As System.ComponentModel.ITypeDescriptorContext, culture As System.Globalization.CultureInfo, value As Object) As Object
      ' Any other text, such as a label with an extra space, falls through to the base converter
      ' and fails there.
      If value IsNot Nothing AndAlso TypeOf value Is String Then
        If CStr(value) = FestzinsPaString Then
          Return Zinsart.FestzinssatzPa
        ElseIf CStr(value) = FestzinsPmString Then
          Return Zinsart.FestzinsPm
        ElseIf CStr(value) = PromilleTageszinsString Then
          Return Zinsart.PromilleTagesszins
        ElseIf CStr(value) = BasiszinsString Then
          Return Zinsart.Basiszins
        ElseIf CStr(value) = KorrentzinsString Then
          Return Zinsart.Korrentzins
        ElseIf CStr(value) = UnverzinslichString Then
          Return Zinsart.Unverzinslich
        End If
      End If

      Return MyBase.ConvertFrom(context, culture, value)
    End Function

    Public Overrides Function ConvertTo(context As System.ComponentModel.ITypeDescriptorContext, culture As System.Globalization.CultureInfo, value As Object, destinationType As System.Type) As Object
      ' Only the listed Zinsart members get a label. For other values the base converter is used,
      ' which for a string target returns the value's ToString text, so an unlisted member appears
      ' under its enum name.
      If destinationType Is GetType(String) AndAlso value IsNot Nothing AndAlso TypeOf value Is Zinsart Then
        If DirectCast(value, Zinsart) = Zinsart.FestzinssatzPa Then
          Return FestzinsPaString
        ElseIf DirectCast(value, Zinsart) = Zinsart.FestzinsPm Then
          Return FestzinsPmString
        ElseIf DirectCast(value, Zinsart) = Zinsart.PromilleTagesszins Then
          Return PromilleTageszinsString
        ElseIf DirectCast(value, Zinsart) = Zinsart.Basiszins Then
          Return BasiszinsString
        ElseIf DirectCast(value, Zinsart) = Zinsart.Korrentzins Then
          Return KorrentzinsString
        ElseIf DirectCast(value, Zinsart) = Zinsart.Unverzinslich Then
          Return UnverzinslichString
        End If
      End If

      Return MyBase.ConvertTo(context, culture, value, destinationType)
    End Function
  End Class

  ''' <summary>
  ''' Konverter für die Zinsart im PropertyGrid.
  ''' </summary>
  ''' 
  ''' <remarks>
  ''' Der Konverter wird im Kontext Nebenforderungen verwendet und 
  ''' ordnet die in der Datenbank gespeicherte Zinsart Texte zu, 
  ''' die dann im Grid angezeigt werden.
  ''' </remarks>
  ''' 
  Public Class ZinsartConverter : Inherits TypeConverter
    ''' <summary>
    ''' Unlike the Zinskennung converter, this one works on stored string codes, not on an enum: the
    ''' empty string is the fixed rate and B, K and S are the other three kinds.
    ''' </summary>
    Private ReadOnly FestzinsString As String = "Fester Zinssatz"
    Private ReadOnly BasiszinsString As String = "Basiszins"
    Private ReadOnly KorrentzinsString As String = "Korrentzins"
    Private ReadOnly SonderzinsString As String = "Sonderzins"

    Public Overrides Function CanConvertFrom(context As System.ComponentModel.ITypeDescriptorContext, sourceType As System.Type) As Boolean
      Return sourceType Is GetType(String)
    End Function

    Public Overrides Function ConvertFrom(context As System.ComponentModel.ITypeDescriptorContext, culture As System.Globalization.CultureInfo, value As Object) As Object
      If value IsNot Nothing AndAlso TypeOf value Is String Then
        If CStr(value) = FestzinsString Then
          ' A fixed rate is stored as an empty string rather than as a letter.
          Return ""
        ElseIf CStr(value) = BasiszinsString Then
          Return "B"
        ElseIf CStr(value) = KorrentzinsString Then
          Return "K"
        ElseIf CStr(value) = SonderzinsString Then
          Return "S"
        End If
      End If

      Return MyBase.ConvertFrom(context, culture, value)
    End Function

    Public Overrides Function ConvertTo(context As System.ComponentModel.ITypeDescriptorContext, culture As System.Globalization.CultureInfo, value As Object, destinationType As System.Type) As Object
      ' Codes other than empty, B, K and S are left to the base converter, so a stored "X" is
      ' shown as X.
      If destinationType Is GetType(String) AndAlso value IsNot Nothing AndAlso TypeOf value Is String Then
        If CStr(value) = "" Then
          Return FestzinsString
        ElseIf CStr(value) = "B" Then
          Return BasiszinsString
        ElseIf CStr(value) = "K" Then
          Return KorrentzinsString
        ElseIf CStr(value) = "S" Then
          Return SonderzinsString
        End If
      End If

      Return MyBase.ConvertTo(context, culture, value, destinationType)
    End Function
  End Class

  ''' <summary>
  ''' Konverter für prozentuale Darstellung von Werten im PropertyGrid.
  ''' </summary>
  Public Class PercentConverter : Inherits TypeConverter
    ''' <summary>
    ''' Prüft, ob der Eigentschaftswert als String da steht.
    ''' </summary>
    Public Overrides Function CanConvertFrom(context As ITypeDescriptorContext, sourceType As Type) As Boolean
      Return sourceType Is GetType(String)
    End Function

    Public Overrides Function ConvertFrom(ByVal context As ITypeDescriptorContext, ByVal culture As CultureInfo, ByVal value As Object) As Object
      Dim valAsDouble As Double

      If TypeOf (value) Is String Then
        ' Removes every percent sign and then parses with the Number style and the current
        ' culture. The value is not divided by 100: with a point as decimal separator, "5.25%"
        ' becomes 5.25.
        If Double.TryParse(Replace(value.ToString(), "%", String.Empty), NumberStyles.Number, Nothing, valAsDouble) Then
          Return valAsDouble
        Else
          ' Unparsable text throws instead of falling back to a default value, so the grid reports
          ' the error rather than storing a number.
          Throw New FormatException("Falsches Prozentformat.")
        End If
      End If
      Return MyBase.ConvertFrom(context, culture, value)
    End Function

    Public Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As CultureInfo, ByVal value As Object, ByVal destinationType As System.Type) As Object
      If destinationType Is GetType(String) AndAlso TypeOf (value) Is Double Then
        ' Always three decimals with a trailing percent sign and no scaling, so 5.25 shows as
        ' 5.250%, using the current culture's decimal separator.
        Return String.Format("{0:0.000}%", value)
      Else
        Return MyBase.ConvertTo(context, culture, value, destinationType)
      End If
    End Function
  End Class

End Namespace
