Imports galvolin.common.ramain

Namespace MSWord.ui
    ''' <summary>
    ''' The central printer settings of the options dialog: the printer list (frmDruckerliste) on the printers
    ''' known so far and the pool's print settings (BENUTZER\32DRUCK.INI).
    ''' </summary>
    Public Class frmZentraleDruckerEinstellungen
        Inherits frmDruckerliste

        Public Sub New(ByVal sHelpFile As String, ByVal printerCache As Dictionary(Of String, PrinterInfo))
            MyBase.New(If(printerCache, New Dictionary(Of String, PrinterInfo)), RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sPoolPath) & "BENUTZER\32DRUCK.INI")
        End Sub
    End Class
End Namespace
