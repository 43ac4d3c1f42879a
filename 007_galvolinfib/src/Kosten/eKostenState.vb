Namespace Kosten
''' <summary>
''' Bit flags, so states combine. For example, Changed Or Billable = 32 + 4 = 36. Test with And, not
''' equality.
''' </summary>
Public Enum eKostenState
    keStateSelected = 2         'ist per Symbol ange klickt
    keStateSelectedWA = 128     'ist per Symbol ange klickt
    keStateSelectionLocked = 256
    'Abgerechnet
    keStateBillable = 4         'Abrechenbar
    keStateBilled = 8           'Abgerechennet
    'Listenzustände
    keStateDeleted = 16         'Gelöscht
    keStateChanged = 32         'Geändert
    keStateOhneAktenbezug = 64  ' Zusatz für Rechnungszeilen, die nicht gebucht werden; für einen Teil der Kosten wird explizit keine Akte angegeben
    keStateSaved = 512          'Gespeichert
    None = 0
    keStateNew = 1
    keStateInserted = keStateNew
    keStateArchived = 1024
End Enum
End Namespace
