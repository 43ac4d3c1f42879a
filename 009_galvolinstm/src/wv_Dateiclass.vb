' Plain auto-properties for two groups of five fields each, with prefixes wv1_ and wv2_, plus two
' further string fields; the class has no logic of its own.
Option Explicit On

Public Class wv_Dateiclass
    Public Property wv1_datum As String
    Public Property wv1_grund As Integer
    Public Property wv1_vorlagezeitraum As String
    Public Property wv1_zeitaufwand As Integer
    Public Property wv1_sachbearbeiter As String

    Public Property wv2_datum As String
    Public Property wv2_grund As Integer
    Public Property wv2_vorlagezeitraum As String
    Public Property wv2_zeitaufwand As Integer
    Public Property wv2_sachbearbeiter As String

    Public Property dummy3 As String
    Public Property anzahl_auftraggeber As String
End Class
