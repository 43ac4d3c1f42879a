' Shows a dialog for picking one or more participants of a case (clsAkte). The caller constructs
' it, sets Mehrfachauswahl before the form loads, and reads DialogResult, AnzahlAusgewählte and
' AusgewählteBeteiligte after it hides. OK copies the tree's selection into oBeteiligte. A
' double-click replaces it with a single participant and sets a flag that changes where the count
' comes from. Each closing path hides the form instead of closing it, so the properties stay
' readable afterwards.
Imports galvolin.stm
Imports galvolin.stm.ui

Namespace ui
    Public Class frmBeteiligtenAuswahl
        ''' <summary>
        ''' Only the double-click handler sets this, and nothing resets it, so once set every later
        ''' count comes from oBeteiligte.
        ''' </summary>
        Dim bDoubleClick As Boolean = False

        ''' <summary>
        ''' Anzahl Mandanten
        ''' </summary>
        Protected iAnzahlMandanten As Integer = 0

        ''' <summary>
        ''' Anzahl Gegner
        ''' </summary>
        Protected iAnzahlGegner As Integer = 0

        ''' <summary>
        ''' Beteiligte Übersetzungsschlüssel
        ''' </summary>
        Protected sBeteiligte As String = String.Empty

        ''' <summary>
        ''' Marker für Mehrfachauswahloption
        ''' </summary>
        Protected bMehrfachauswahl As Boolean = False

        ''' <summary>
        ''' Liste der aktuell ausgewählten Beteiligten
        ''' </summary>
        Protected oBeteiligte As New List(Of clsAktenbeteiligter)

        Public Property Mehrfachauswahl() As Boolean
            Get
                Return bMehrfachauswahl
            End Get
            Set(ByVal value As Boolean)
                bMehrfachauswahl = value
            End Set
        End Property

        Public Property Beteiligte() As String
            Get
                Return sBeteiligte
            End Get
            Set(ByVal value As String)
                ' A null value is stored as an empty string, so the getter never returns Nothing.
                If value IsNot Nothing Then
                    sBeteiligte = value
                Else
                    sBeteiligte = String.Empty
                End If
            End Set
        End Property

        ''' <summary>
        ''' Anzahl Gegner
        ''' </summary>
        Public Property AnzahlGegner() As Integer
            Get
                Return iAnzahlGegner
            End Get
            Set(ByVal value As Integer)
                ' A negative value is stored as its magnitude, so -3 becomes 3.
                iAnzahlGegner = System.Math.Abs(value)
            End Set
        End Property

        ''' <summary>
        ''' Anzahl Mandanten
        ''' </summary>
        Public Property AnzahlMandanten() As Integer
            Get
                Return iAnzahlMandanten
            End Get
            Set(ByVal value As Integer)
                iAnzahlMandanten = System.Math.Abs(value)
            End Set
        End Property

        ''' <summary>
        ''' Anzahl ausgewählte Beteiligte
        ''' </summary>
        Public ReadOnly Property AnzahlAusgewählte() As Integer
            Get
                ' The value depends on how the dialog ended: the tree's live selection after OK or
                ' cancel, or the list length (1) after a double-click.
                Return GetSelectedCount()
            End Get
        End Property

        ''' <summary>
        ''' Liste der aktuell ausgewählten Beteiligten
        ''' </summary>
        Public ReadOnly Property AusgewählteBeteiligte() As List(Of clsAktenbeteiligter)
            Get
                Return oBeteiligte
            End Get
        End Property

        ''' <summary>
        ''' Konstruktor der Form
        ''' </summary>
        Public Sub New(ByVal oAkte As clsAkte, ByVal sHelpfile As String, Optional ByVal sÜberschrift As String = Nothing)
            InitializeComponent()

            If sÜberschrift IsNot Nothing Then
                Me.Text = sÜberschrift
            End If

            ' oAkte must not be null; five spaces separate the file number from the short info.
            Me.lblWahl.Text = "Akte:   " + oAkte.sAktennummer + Space(5) + oAkte.sAktenkurzinfo

            ' Without a help file the provider keeps its designer namespace, but topic 2500 is
            ' still assigned below.
            If sHelpfile IsNot Nothing Then
                Me.RaHelpProvider1.HelpNamespace = sHelpfile
            End If

            Dim HelpProvider = Me.RaHelpProvider1
            HelpProvider.SetHelpString(Me, "2500")
            HelpProvider.SetHelpNavigator(Me, HelpNavigator.TopicId)
            HelpProvider.SetShowHelp(Me, True)
        End Sub

        Private Function GetSelectedCount() As Integer
            If bDoubleClick Then
                'Doppelklick in der Liste übergibt nur einen ausgewählten Beteiligten und ist per Definition Einfachauswahl, auch
                'wenn Mehrfachselektion in der Liste aktiv sein kann
                Return oBeteiligte.Count
            Else
                ' Reads the tree's selection on each call rather than the stored list.
                Return aBetBaum1.GetAusgewaehlteBeteiligte.Count
            End If
        End Function

        Private Sub frmBeteiligtenAuswahl_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        End Sub

        Private Sub frmBeteiligtenAuswahl_Load(sender As Object, e As EventArgs) Handles Me.Load
            Me.Icon = Helper.GetActualIconWord(True)
            ' The value is copied only here, so Mehrfachauswahl must be set before the form is
            ' first shown; later changes don't reach the tree.
            Me.aBetBaum1.Multipleselection = bMehrfachauswahl
        End Sub

        Private Sub XpsAbschluss1_ButtonAbbruchClick(sender As Object, e As EventArgs) Handles XpsAbschluss1.ButtonAbbruchClick
            ' Uses Abort rather than Cancel, and oBeteiligte keeps whatever it held before.
            Me.DialogResult = DialogResult.Abort
            Me.Hide()
        End Sub

        Private Sub XpsAbschluss1_ButtonOKClick(sender As Object, e As EventArgs) Handles XpsAbschluss1.ButtonOKClick
            Me.DialogResult = DialogResult.OK
            ' Replaces the list reference, so a list obtained earlier through
            ' AusgewählteBeteiligte no longer reflects the selection.
            oBeteiligte = aBetBaum1.GetAusgewaehlteBeteiligte
            Me.Hide()
        End Sub

        Private Sub aBetBaum1_DoubleClickBeteiligter(ByVal Beteiligter As galvolin.stm.clsAktenbeteiligter) Handles aBetBaum1.DoubleClickBeteiligter
            'Doppelklick übernehmen, Mehrfachauswahl ist hier per Definition Einfachauswahl
            oBeteiligte.Clear()
            ' Exactly one entry results even when multiple selection is enabled in the tree.
            oBeteiligte.Add(Beteiligter)

            'Marker setzen, damit GetSelectedCount() den korrekten Wert liefert
            bDoubleClick = True

            ' Hide instead of Close keeps the form alive so the caller can still read the
            ' selection.
            Me.DialogResult = DialogResult.OK
            Me.Hide()
        End Sub

        Private Sub XpToolBar1_ButtonInfoClick(sender As Object, e As EventArgs) Handles XpToolBar1.ButtonInfoClick
            ' Only when the main menu is running, the Ctrl+Alt+F1 key combination is passed with
            ' the "32word" app string to the key handler.
            If Helper.HauptmenueGestartet Then
                Dim KeyClass = New common.ramain.RAclsRAKeys
                Dim appstring = "32word"

                KeyClass.RA_Keys(False, New KeyEventArgs(Keys.F1 Or Keys.Control Or Keys.Alt), appstring)
            End If
        End Sub
    End Class
End Namespace
