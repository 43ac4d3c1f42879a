' Checks the runtime version by searching entry 283 of RADat for a marker text, and holds the
' variable type display names and the help file name.
Imports galvolin.common.ramain

Friend Module UIVars

    Public Function RA2008() As Boolean
        ' InStr returns 0 when the marker is absent, so any match position counts as true.
        Return InStr(RARuntime.Instance.RADat(283), "V3.09") > 0
    End Function

    Public Function RA2005OK() As Boolean
        Return InStr(RARuntime.Instance.RADat(283), "V2.09") > 0
    End Function

    Public Const sVARTYPENAME_ADRESSE As String = "Adressnummer"
    Public Const sVARTYPENAME_CHECKBOX As String = "Ja/Nein-Checkbox"
    Public Const sVARTYPENAME_DATUM As String = "Datum"
    Public Const sVARTYPENAME_BETRAG As String = "Betrag"
    Public Const sVARTYPENAME_TEXT As String = "Text"
    Public Const sVARTYPENAME_IFBEDINGUNG As String = "Ja/Nein-Checkbox für Textbausteine"
    'neue PFADE (ab VB.NET):
    Public Const WDMHelpFile As String = "\hd-e25.chm"

End Module
