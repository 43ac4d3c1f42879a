' Part of a Windows form that declares a delegate for dialog-centering events and enumerations for
' save targets and print mode.
Imports galvolin.common.ramain
Imports galvolin.common.contracts
Imports galvolin.common.out.Printer
Imports galvolin.tvp.printword
Partial Public Class frmDruck3
	Inherits System.Windows.Forms.Form

	Public Delegate Sub OnCenterDialogEventHandler( _
			 ByVal sender As Object, _
			 ByVal e As CenterFormEventArgs)

#Region "Enumerationen"

	''' <summary>
	''' Each value is its own bit, so targets can be combined with Or, e.g. EAkte Or Druckdatei = 3,
	''' while none = 0 selects no target.
	''' </summary>
	Public Enum SaveOptions
		none = 0
		EAkte = 1
		Druckdatei = 2
		Text = 4
	End Enum

	Public Enum TV_PrintMode As Short
		TV_PrintMode_Standard = 0
		TV_PrintMode_SelvoLio = 1
	End Enum
#End Region



End Class
