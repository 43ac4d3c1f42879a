Namespace common.ramain
Public Structure LizenzTyp
    Dim Demo As Boolean     'als Demo-Lizenz gekennzeichnet wenn True
    ''' <summary>
    ''' VBFixedString sizes apply only to VB file and record I/O; assigning a longer string here is
    ''' not truncated.
    ''' </summary>
    <VBFixedString(8)> Dim Nr As String
    ' 8-stellige Lizenznummer
    <VBFixedString(50)> Dim Nam As String
    ' Bezeichnung
    <VBFixedString(8)> Dim Modul As String
    ' logische Einheit (Module)
    Dim Akten As Long
    ' Anzahl Akten
    Dim Anzahl As Long
    ' Anzahl Arbeitsplätze
    Dim Von As Date
    ' gültig von
    Dim Bis As Date
    ' gültig bis
    Dim lStatus As Long
    'Status der Lizenz RALIZENZ_STATUS_NORMAL,RALIZENZ_STATUS_GEKUENDIGT,RaLizeng_Status_In_Abwicklung
    Dim AnzahlAktenAbwicklungsvertrag As Integer 'Anzahl Akten im Status Abwicklung
End Structure
End Namespace
