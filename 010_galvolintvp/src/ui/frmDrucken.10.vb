' Declares, in this part of the partial form, a delegate type for centering a dialog with
' CenterFormEventArgs and three Short-based enums whose members have fixed values from zero.
Namespace ui
Partial Public Class frmDrucken
    Inherits System.Windows.Forms.Form

    Public Delegate Sub OnCenterDialogEventHandler(ByVal sender As Object, ByVal e As CenterFormEventArgs)

    Private Enum Save_Modi_Poss As Short
        SAVE_MODE_NONE = 0
        SAVE_MODE_EAKTE = 1
        SAVE_MODE_DD = 2
        ''' <summary>
        ''' The value 3 equals the bitwise Or of SAVE_MODE_EAKTE (1) and SAVE_MODE_DD (2).
        ''' </summary>
        SAVE_MODE_BOTH = 3
    End Enum

    Public Enum TV_Modus As Short
        TV_MODUS_NONE = 0
        TV_MODUS_WORD = 1
        TV_MODUS_LIBREOFFICE = 2
    End Enum

    Public Enum TV_PrintMode As Short
        TV_PrintMode_Standard = 0
        TV_PrintMode_SelvoLio = 1
    End Enum
End Class
End Namespace
