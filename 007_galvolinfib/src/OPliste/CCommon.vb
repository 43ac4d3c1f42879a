' Shared settings for the open-items list: the order of the grid columns, the names and pool
' locations of its INI and data files, the selection and sort modes, and the default column widths
' and visibility. The path properties are worked out again on every read from the runtime's pool
' path. The per-user files also use the current user's number, so they follow whichever
' workstation and user RARuntime holds at that moment. Each pipe-separated default string has one
' entry per ColumnItem index.
Imports galvolin.common.ramain

Namespace OPliste
    Public Class CCommon

        ''' <summary>
        ''' The values are implicit and run on from 0, so the trailing "'= n" comments stay right
        ''' only while no member is inserted above them. GRDOP_COLCOUNT works out to 23 and serves
        ''' as the column count.
        ''' </summary>
        Public Enum ColumnItem
            GRDOP_RGNR = 0
            GRDOP_RGDAT '= 1
            GRDOP_AKTNR '= 2
            GRDOP_AKTBEZ '= 3
            GRDOP_ADR '= 4
            GRDOP_ADRBEZ '= 5
            GRDOP_MS '= 6
            GRDOP_LMAHN '= 7
            GRDOP_FORDER '= 8
            GRDOP_STATUS '= 9
            GRDOP_RGBETR '= 10
            GRDOP_FAELLIGKEIT '= 11
            GRDOP_OPKZ '= 12
            GRDOP_SB '= 13
            GRDOP_REF '= 14
            GRDOP_MWST '= 15
            GRDOP_BETREFFMANDANT
            GRDOP_BETREFFGEGNER
            GRDOP_FAX
            GRDOP_MARK

            GRDOP_HistoryID '= 20
            GRDOP_SORTIDX
            GRDOP_EmpfArtID  'unterdrückte Empfangsart

            GRDOP_COLCOUNT
        End Enum

        ''' <summary>
        ''' Shared by all instances; it holds GRDOP_RGNR (0) until something assigns it.
        ''' </summary>
        Public Shared ColItem As ColumnItem

        Public Const OPININET As String = "OP_Net.INI"
        Public Const OPINI As String = "OP.INI"
        Public Const RAGELDINI As String = "RAGELDNET.INI"

        Public Const MONEYSYMBOL As String = ChrW(8364)
        Public Const APPTITLE As String = "Offene Posten Liste I"
        ''' <summary>
        ''' One file for all users, unlike OPINI_POOL and RAGeldINI_POOL, which sit in a folder
        ''' named after the user's number.
        ''' </summary>
        Public Shared ReadOnly Property OPGLOBALINI As String
            Get
                Return RARuntime.Instance.RAPlatz.sPoolPath.CombinePath("Benutzer\OPGlobal.ini")
            End Get
        End Property

        Public Shared ReadOnly Property OPINI_POOL As String
            Get
                ' For example, user number 7 gives Benutzer\7\OP.ini, joined to the pool path with
                ' CombinePath.
                Return RARuntime.Instance.RAPlatz.sPoolPath.CombinePath("Benutzer\" & RARuntime.Instance.RABenutzer.lNummer.ToString & "\OP.ini")
            End Get
        End Property
        Public Shared ReadOnly Property RAGeldINI_POOL As String
            Get
                Return RARuntime.Instance.RAPlatz.sPoolPath.CombinePath("Benutzer\" & RARuntime.Instance.RABenutzer.lNummer.ToString & "\RAGeldNet.ini")
            End Get
        End Property
        Public Shared ReadOnly Property MSFile As String
            Get
                Return RARuntime.Instance.RAPlatz.sPoolPath.CombinePath("Standard\mstlist.txt")
            End Get
        End Property
        Public Shared ReadOnly Property OPKZFile As String
            Get
                Return RARuntime.Instance.RAPlatz.sPoolPath.CombinePath("mas\OPKennZ.msk")
            End Get
        End Property

        Public Enum Programfunction
            fktOPliste
            fktRechnungssummenliste
            fktMahnung
            fktSuchen
            OP_All_InOne
        End Enum
        Public Enum Selection
            SEL_RGNR
            SEL_ADRNR
            SEL_AKTNR
            SEL_RGDATE
            SEL_LMAHN
            SEL_OFFBETRAG
            SEL_MS
            SEL_RGBETRAG
            SEL_VORSCHUSS
            SEL_GUTSCHRIFT
        End Enum
        Public Enum Sort
            SORT_RGNR
            SORT_RGDATE
            SORT_AKTNR
            SORT_AKTBEZ
            SORT_ADRNR
            SORT_ADRBEZ
            SORT_MS
            SORT_LMAHN
            SORT_OFFBETRAG
            SORT_RGBETRAG
            SORT_OPKZ
            SORT_SB
            SORT_REF
        End Enum
        ''' <summary>
        ''' Has 23 entries, one per ColumnItem index up to GRDOP_COLCOUNT. The last three (history
        ''' ID, sort index, suppressed receive type) have width 0.
        ''' </summary>
        Public Const ColumnSizeDefault As String = "80|80|100|200|80|200|60|100|120|100|150|80|40|40|40|40|150|150|150|80|0|0|0"
        Public Const ColumnVisibleOP As String = "True|True|True|False|True|False|True|True|True|True|True|False|True|True|True|False|False|False|False|False|False|False|False"
        ''' <summary>
        ''' Differs from ColumnVisibleOP at index 10, where the invoice amount is hidden, and at 18
        ''' and 19, where fax and mark are shown.
        ''' </summary>
        Public Const ColumnVisibleMahn As String = "True|True|True|False|True|False|True|True|True|True|False|False|True|True|True|False|False|False|True|True|False|False|False"
        ''' <summary>
        ''' A Shared field rather than a Const, so it can be changed at run time. The pattern gives
        ''' grouping and two decimals, e.g. 1234.5 becomes 1,234.50 with the current culture's
        ''' separators.
        ''' </summary>
        Public Shared MONEYFORMAT As String = "#,##0.00"

    End Class
End Namespace
