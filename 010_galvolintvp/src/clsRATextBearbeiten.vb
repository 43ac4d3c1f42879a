' Shows the frmBearbeiten editing dialog for one file as a modal window. It either uses bounds
' stored through SetPosition or opens the window maximized. The dialog's CenterForm requests are
' passed on as this class's CenterFormular event so the host can position it. The constructor
' records the calling instance and help file and creates the trace used for create/destroy
' logging.
Imports galvolin.common.xptrace
Imports galvolin.common.contracts
Imports galvolin.tvp.textauswahl.ui
Imports System.Windows.Forms

Public Class clsRATextBearbeiten
    Public Event CenterFormular(ByVal sender As Object, ByVal e As CenterFormEventArgs)
    Protected mbAufruferKTV As Boolean

    Protected mbPositionSet As Boolean

    Protected mLeft As Integer
    Protected mTop As Integer
    Protected gWidth As Integer
    Protected gHeight As Integer

    Property AufruferKTV() As Boolean
        Get
            AufruferKTV = mbAufruferKTV
        End Get
        Set(ByVal Value As Boolean)
            mbAufruferKTV = Value
        End Set
    End Property

    Public Overridable Sub ZeigeBearbeitenFenster(ByVal vsFilename As String)
        Dim oDialog As frmBearbeiten
        ' The dialog receives the inverse of AufruferKTV as its first argument.
        oDialog = New frmBearbeiten(Not mbAufruferKTV, "clsRATextBearbeiten")
        AddHandler oDialog.CenterForm, AddressOf OnCenterFormular
        ' The event is raised before the stored bounds are applied, so bounds from SetPosition
        ' override any placement a handler makes here.
        OnCenterFormular(oDialog)
        oDialog.Dateiname = vsFilename
        ' Once SetPosition has run, every later dialog uses those bounds, because no member clears
        ' mbPositionSet.
        If mbPositionSet Then
            oDialog.Left = mLeft
            oDialog.Top = mTop
            oDialog.Width = gWidth
            oDialog.Height = gHeight
        Else
            oDialog.WindowState = FormWindowState.Maximized
        End If
        oDialog.ShowDialog()

        ' The handler is removed before disposal so the dialog holds no reference back to this
        ' instance.
        If Not oDialog Is Nothing Then
            RemoveHandler oDialog.CenterForm, AddressOf OnCenterFormular
            oDialog.Dispose()
        End If
    End Sub

    Public Sub SetPosition(ByVal vLeft As Integer, ByVal vTop As Integer, ByVal vWidth As Integer, ByVal vHeight As Integer)
        mLeft = vLeft
        mTop = vTop
        gWidth = vWidth
        gHeight = vHeight
        mbPositionSet = True
    End Sub

    Protected Sub OnCenterFormular(ByVal oDialog As System.Windows.Forms.Form)
        RaiseEvent CenterFormular(Me, New CenterFormEventArgs(oDialog))
    End Sub

    ''' <summary>
    ''' Forwards the dialog's own CenterForm event and keeps the dialog as sender, while the
    ''' overload above passes Me.
    ''' </summary>
    Protected Sub OnCenterFormular(ByVal sender As Object, ByVal e As CenterFormEventArgs)
        RaiseEvent CenterFormular(sender, e)
    End Sub

    Private sAufrufer As String = String.Empty
    Private sHelpFile As String = String.Empty
    ''' <summary>
    ''' Nothing for either argument leaves the matching field at String.Empty.
    ''' </summary>
    Public Sub New(ByVal sHilfedatei As String, Optional sAufrufInstanz As String = Nothing)
        If Not sAufrufInstanz Is Nothing Then
            sAufrufer = sAufrufInstanz
        End If

        oXPTrace = New common.xptrace.XPTrace("clsRATextBearbeiten", XPtraceAssemblyDebug.AssemblyComponent)
        If oXPTrace.RADebugFlag(XPtraceSysDebug.SysDebugCreateDestroy) Then
            oXPTrace.Monitor("New", sAufrufer)
        End If

        If Not sHilfedatei Is Nothing Then
            sHelpFile = sHilfedatei
        End If
    End Sub

    Private oXPTrace As XPTrace

End Class
