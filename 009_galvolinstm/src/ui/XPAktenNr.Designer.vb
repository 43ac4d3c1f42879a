Imports System.ComponentModel
Imports galvolin.ui
Imports galvolin.common.ramain
Imports galvolin.stm.ui

Namespace ui

    Partial Class XPAktenNr

        Private components As System.ComponentModel.IContainer

        Private WithEvents _tableLP As System.Windows.Forms.TableLayoutPanel
        Private WithEvents _borderPanel As BorderPanel
        Private WithEvents _mainPanel As XPAktenNr.MainPanel
        Private WithEvents _aiNotiz As AktennotizIndicator
        Private WithEvents _hpVerlauf As HistoryPopup
        Private WithEvents _cboFokoUnter As galvolin.ui.XPComboSimple
        Private WithEvents _rightLabel As TextRect

    End Class
End Namespace
