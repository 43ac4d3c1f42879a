Namespace ui
    ''' <summary>Which case worker of a file the combo box offers.</summary>
    Public Enum EnumSachbearbeiterArt
        Bearbeiter = 0
    End Enum

    ''' <summary>The order of the case workers in the list.</summary>
    Public Enum EnumSachbearbeiterSortOrder
        Code = 0
    End Enum

    ''' <summary>
    ''' The combo box of case workers (successor of galvolin.stm.ui.OBSOLETE_XPSachbearbeiterCombo), on the suite's
    ''' combo box with its "all" entry and list rights.
    ''' </summary>
    <System.ComponentModel.Description("SELVOLIO NET SachbearbeiterComboBox")>
    Public Class XPSachbearbeiterCombo
        Inherits galvolin.ui.XPComfoBase

        Public Property SachbearbeiterArt As EnumSachbearbeiterArt
        Public Property SortOrder As EnumSachbearbeiterSortOrder
    End Class
End Namespace
