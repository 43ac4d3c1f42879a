' Provides a bordered image control that opens a hidden drop-down list so the user can pick a
' value. The label fills the control and shows the image from TheCurrentImageValue. Clicking the
' label or focusing the control runs showList, which preselects the entry that matches
' TheCurrentSearchTextInTheCombo and drops the combo open. Picking an entry passes its index to
' the overridable SelectedIndexChanged and refreshes the image; once the list is closed, it also
' raises DKSValueClick and can send TAB. The counter _iOnInternalRefresh mutes selection handling
' while the control changes the combo itself, and LockUserInput stops the list from opening and
' hatches the label.
Imports galvolin.ui
Imports System.Drawing.Drawing2D
Imports System.Runtime.InteropServices

Namespace ui
Public Class ctrlDKSPrefixBase

#Region "Declarations"

    Protected Delegate Sub DKSValueClickEventHandler(ByVal sender As Object, ByVal e As EventArgs)
    Protected Event DKSValueClick As DKSValueClickEventHandler

    <DllImport("user32.dll", EntryPoint:="GetDCEx", CharSet:=CharSet.Auto)>
    Private Shared Function GetDCEx(ByVal hwnd As IntPtr, ByVal hRgn As IntPtr, ByVal flags As Integer) As IntPtr
    End Function

    <DllImport("user32.dll", EntryPoint:="ReleaseDC", CharSet:=CharSet.Auto)>
    Private Shared Function ReleaseDC(ByVal hwnd As IntPtr, ByVal hdc As IntPtr) As Integer
    End Function

    '---- Konstruktion/Destruktion -------------------------------------
    Public Sub New()
        ' initInternalData runs before InitializeComponent because it only sets fields.
        ' initControl runs after it because it needs lblDirection and cmbDKSValue to exist.
        MyBase.New()
        ' Initialisierungen
        _parentForm = Nothing
        Me.DoNotCallDoEvents = False
        initInternalData()
        InitializeComponent()
        initControl()
    End Sub

    Private _DoNotCallDoEvents As Boolean
    <ComponentModel.DefaultValue(False)> _
    Public Property DoNotCallDoEvents() As Boolean
        Get
            Return _DoNotCallDoEvents
        End Get
        Set(ByVal value As Boolean)
            _DoNotCallDoEvents = value
        End Set
    End Property
    ''' <summary>
    ''' Pumps pending window messages unless DoNotCallDoEvents is set. showList uses it between
    ''' preselecting an entry and showing the combo.
    ''' </summary>
    Private Sub ggfDoEvents()
        If Not DoNotCallDoEvents Then
            System.Windows.Forms.Application.DoEvents()
        End If
    End Sub

    Private _bControlInitDone As Boolean
    ''' <summary>
    ''' This is a nesting counter, not a flag, so nested internal updates keep selection events
    ''' muted until the outermost one decrements it back to 0.
    ''' </summary>
    Private _iOnInternalRefresh As Integer

    ' Der Border (Der Rand)
    Private _theBorderColor As Color
    Public Property TheBorderColor() As Color
        Get
            Return _theBorderColor
        End Get
        Set(ByVal Value As Color)
            _theBorderColor = Value
            Invalidate()
        End Set
    End Property
    Private _theRegularBkGrColor As Color
    Private _theLockBkGrColor As Color
    Private _bLockUserInput As Boolean

    '########################################################
    '//!! muss private sein, sonst wird das Property des ableitenden Cons. verdeckt !!//
    Private _bAutoSendTabKey As Boolean = True
    '########################################################

#End Region

    '------------------------------------------------------------
    '---- Affix property stuff --------------------------------
    '------------------------------------------------------------

#Region "Affix Properties"

    Public Property LockUserInput() As Boolean
        Get
            Return _bLockUserInput
        End Get
        Set(ByVal Value As Boolean)
            doLockUserInput(Value)
        End Set
    End Property


    Public Property AutoSendTabKey() As Boolean
        Get
            Return _bAutoSendTabKey
        End Get
        Set(ByVal Value As Boolean)
            _bAutoSendTabKey = Value
        End Set
    End Property


#End Region

    '------------------------------------------------------------
    '---- Affix function stuff --------------------------------
    '------------------------------------------------------------

#Region "Affix functions"


    ''' <summary>
    ''' Hook for derived classes to add entries to the combo. It is called once from initDKSCombo,
    ''' and the base version adds nothing.
    ''' </summary>
    Protected Overridable Sub fillDKSCombo(ByVal theCombo As XPComfo)
    End Sub


    '----------------------------------------
    Protected Overridable ReadOnly Property TheCurrentSearchTextInTheCombo() _
    As String
        Get
            ' The text showList searches for with FindString. The base returns an empty string.
            Return String.Empty
        End Get
    End Property

    '----------------------------------------
    Protected Overridable ReadOnly Property TheCurrentImageValue() As Image
        Get
            ' The image refreshState puts on the label. The base returns Nothing, which leaves the
            ' label blank.
            Return Nothing
        End Get
    End Property

    '----------------------------------------
    Protected Overridable Sub SelectedIndexChanged(ByVal iIdx As Integer)
    End Sub


    '----------------------------------------
    Protected Overridable Sub initInternalData()
        _bControlInitDone = False
        _iOnInternalRefresh = 0

        'Der Border (der Rand)
        _theBorderColor = Color.FromArgb(142, 150, 153)

        _bLockUserInput = False
    End Sub


    ''' <summary>
    ''' Setting Height and Width here raises OnResize, but _bControlInitDone is still False, so the
    ''' label stays at 0,0 until initialization ends.
    ''' </summary>
    Protected Overridable Sub initControl()

        lblDirection.Left = 0
        lblDirection.Top = 0
        Me.Height = lblDirection.Height
        Me.Width = lblDirection.Width

        _theRegularBkGrColor = lblDirection.BackColor
        _theLockBkGrColor = Color.LightGray

        initDKSCombo()

        _bControlInitDone = True
    End Sub

    ''' <summary>
    ''' The combo is kept hidden, zero-width and out of the tab order. It only becomes visible while
    ''' its list is dropped down, and DropDownClosed hides it again.
    ''' </summary>
    Protected Sub initDKSCombo()
        With cmbDKSValue
            .DropDownStyle = ComboBoxStyle.DropDownList
            .TabStop = False
            .Width = 0
            .Visible = False
        End With
        fillDKSCombo(cmbDKSValue)
    End Sub
    Protected Sub showList()
        initParentForm()

        Dim theText As String
        theText = TheCurrentSearchTextInTheCombo

        Dim lIdx As Integer
        With cmbDKSValue
            ' Raising the counter stops the SelectedIndex assignment below from being treated as a
            ' user choice in cmbDKSValue_SelectedIndexChanged.
            _iOnInternalRefresh += 1

            ' Places the combo 1 pixel above the bottom edge so its list opens under the control.
            ' For example, a control height of 24 and a combo height of 21 give Top = 2.
            .Top = Me.Height - .Height - 1
            .Left = 1
            .Width = 0
            'Anpassung neue 3rd Party Combo =>
            .MaxDropDownItems = 20

            lIdx = .FindString(theText)
            If (lIdx < 0) Then
                ' Nothing for an Integer is 0, so when FindString finds no match (-1) the first
                ' entry is selected.
                lIdx = Nothing
            End If
            .SelectedIndex = lIdx
            ggfDoEvents()
            .Visible = True
            .Focus()
            .DroppedDown = True
            _iOnInternalRefresh -= 1
        End With
    End Sub

    '----------------------------------------
    Protected Overridable Sub refreshState()
        ' Does nothing before initControl has finished, so the overridable image lookup never runs
        ' on a half-built control.
        If (_bControlInitDone) Then
            Dim theImage As Image
            Try
                ' The Finally block always undoes this increment, even when the image lookup
                ' throws, so later user selections are not muted for good.
                _iOnInternalRefresh += 1
                theImage = TheCurrentImageValue
                ' Keeps the label above the combo. Its text is cleared so that only the image
                ' shows.
                lblDirection.BringToFront()
                lblDirection.Text = String.Empty
                lblDirection.Image = theImage
            Catch exc As Exception
                ' Errors from the derived image lookup are reported through Tools.ErrorMessage
                ' instead of being passed up to the caller.
                Tools.ErrorMessage(exc, True)
            Finally
                _iOnInternalRefresh -= 1
            End Try
        End If
    End Sub

    Protected Sub doLockUserInput(ByVal bLock As Boolean)
        ' Only a real change stores the value and triggers a repaint.
        If (_bLockUserInput <> bLock) Then
            _bLockUserInput = bLock
            Invalidate()
        End If
    End Sub

#End Region

    '------------------------------------------------------------
    '---- Event handling --------------------------------------
    '------------------------------------------------------------

#Region "Event overrides"

    Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
        '//chain method//
        MyBase.OnResize(e)

        Static bDoOnResizeDisable As Boolean = False
        '--- Sichtbares korrigieren ----
        If Not bDoOnResizeDisable Then
            ' Insets the label by 1 pixel on every side so the border drawn in OnPaint stays
            ' visible. For example, a 100x24 control gives a 98x22 label at 1,1.
            If _bControlInitDone Then
                With Me.lblDirection
                    .Top = 1
                    .Left = 1
                    .Height = Me.Height - 2
                    .Width = Me.Width - 2
                End With
            End If
        End If
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        '//MyBase.OnPaint mustn't be called because 'WE' are paintING//
        Dim theGraphic As Graphics
        theGraphic = e.Graphics

        Dim theRectangle As Rectangle
        ' Width-1 and Height-1 keep the 1-pixel pen inside the client area, so the right and
        ' bottom edges are not clipped.
        theRectangle = New Rectangle(0, 0, Me.Width - 1, Me.Height - 1)

        Using theBorderPen As New Pen(TheBorderColor, 1)
            theGraphic.DrawRectangle(theBorderPen, theRectangle)
        End Using
    End Sub

    Private Sub lblDirection_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblDirection.Click
        If Not LockUserInput Then
            showList()
        End If
    End Sub


    Private Sub lblDirection_Paint(ByVal sender As System.Object, ByVal pea As System.Windows.Forms.PaintEventArgs) Handles lblDirection.Paint
        If (LockUserInput) Then
            Dim bgRectangle As New Rectangle(0, 0,
                lblDirection.Width - 1, lblDirection.Height - 1)
            ' A transparent background colour lets the label's image show through the diagonal
            ' grey hatch that marks locked input.
            Using bgBrush As New HatchBrush(HatchStyle.LightUpwardDiagonal,
                Color.LightGray, Color.Transparent)
                pea.Graphics.FillRectangle(bgBrush, bgRectangle)
            End Using
        End If
    End Sub

#End Region

    '------------------------------------------------------------
    '---- Eigene Methoden & event handling --------------------
    '------------------------------------------------------------

#Region "our own methods and event handling" '---- hier muss sich der programmierer kümmern -------------

    Private Sub cmbDKSValue_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbDKSValue.GotFocus
        showList()
    End Sub


    Private Sub cmbDKSValue_DropDownClosed(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbDKSValue.DropDownClosed
        cmbDKSValue.Visible = False
    End Sub


    ''' <summary>
    ''' While the counter is above 0 the change comes from showList or refreshState and is ignored.
    ''' </summary>
    Private Sub cmbDKSValue_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbDKSValue.SelectedIndexChanged
        If (_iOnInternalRefresh > 0) Then Return
        If Not LockUserInput Then
            With Me.cmbDKSValue
                SelectedIndexChanged(.SelectedIndex)
                refreshState()
                ' DKSValueClick and the TAB key are raised only when the list is not dropped down
                ' at the moment of the change. Changes made while the list is open only update the
                ' derived state and the image.
                Select Case .DroppedDown
                    Case False
                        RaiseEvent DKSValueClick(Me, New EventArgs)
                        If AutoSendTabKey Then
                            ' Sending TAB moves focus to the next control once a value has been
                            ' chosen.
                            SendKeys.Send("{TAB}")
                        End If
                End Select
            End With
        End If
    End Sub

    Private Sub ctrlDKSPrefixBase_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.GotFocus
        showList()
    End Sub

    '######### Button Enter Click Simulation #########
    Private WithEvents _parentForm As Form

    Private Sub initParentForm()
    End Sub

    ''' <summary>
    ''' Pressing Enter without Shift while the combo is the active child raises DKSValueClick. Any
    ''' exception from a subscriber is caught and discarded.
    ''' </summary>
    Private Sub _parentForm_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles _parentForm.KeyDown
        If Me.ActiveControl IsNot Nothing Then
            If Me.ActiveControl Is cmbDKSValue Then
                If (e.KeyCode = Keys.Enter) AndAlso (Not e.Shift) Then
                    Try
                        RaiseEvent DKSValueClick(Me, New EventArgs)
                    Catch exc As Exception
                    End Try
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' DKSValueClick is raised each time focus leaves the control, and exceptions from subscribers
    ''' are discarded.
    ''' </summary>
    Private Sub ctrlDKSPrefixBase_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Leave
        Try
            RaiseEvent DKSValueClick(Me, New EventArgs)
        Catch exc As Exception
        End Try
    End Sub


#End Region

End Class
End Namespace
