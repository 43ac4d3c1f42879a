' Editor form that keeps an x08 DocMgrModel passed in through SetDocModel and has two late-bound
' z-order helpers.
Imports talrevik.business.documentmanager.interfaces

Namespace frmPDFEditor
Public Class frmPDFEditor


    Private _DocMgrModel As elitxml.x08.DocMgrModel
    Public Sub SetDocModel(ByVal DocMgrModel As elitxml.x08.DocMgrModel)
        _DocMgrModel = DocMgrModel
    End Sub

    ''' <summary>
    ''' ZOrder sends the control to the back, and ZOrderDown brings it to the front. The calls are
    ''' late-bound on Object and are skipped for Nothing.
    ''' </summary>
    Private Sub ZOrder(ByVal ZOrderedControl As Object)
        If ZOrderedControl IsNot Nothing Then ZOrderedControl.SendToBack()
    End Sub

    Private Sub ZOrderDown(ByVal ZOrderedControl As Object)
        If ZOrderedControl IsNot Nothing Then ZOrderedControl.BringToFront()
    End Sub
End Class
End Namespace
