' Extra properties of a cost entry: file and case worker data, a billed flag, fee key, hourly
' rate, from/to times as text, minutes, VAT and gross amounts, and minimum time.
Namespace Kosten
Public Interface IExtendedProperties

    ' Akten und SB Aktendaten
    Property Aktenbezeichnung() As String
    Property Mandant() As String
    Property Referat() As String
    Property AktensachbearbeiterName() As String
    Property SachbearbeiterName() As String

    ' Cost's internal
    Property abgerechnet() As Boolean

    ' Weitere Eigenschaften
    Property Honorarschl() As String
    Property Stundensatz() As String
    Property von() As String
    Property bis() As String

    Property Min() As Integer

    Property MwStBetrag() As Decimal
    Property BruttoBetrag() As Decimal

    Property Mindestzeit() As Integer

End Interface
End Namespace
