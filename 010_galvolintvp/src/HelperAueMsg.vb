Partial Public Class Helper
    ''' <summary>
    ''' Whether the print dialog hands its window to the AUE messages. The parameter number of the switch is not
    ''' in the code that is here: 7, which AufParameterAktiv answers with False.
    ''' </summary>
    Public Shared Function AueMsgAktiv() As Boolean
        Return AufParameterAktiv(7, 0)
    End Function

    ''' <summary>
    ''' Publishes the form's window handle for the AUE messages, as WriteHwndForm does for the host.
    ''' </summary>
    Public Shared Sub InitAueMsg(ByVal frm As Form)
        WriteHwndForm(frm.Handle, "HWndAue")
    End Sub
End Class
