' Shows a dialog where the user edits a remark for a deed in draft or original mode. The
' constructor stores the file number, deed number and mode. On load, the text box is pre-filled
' with a description built from those values. OK or Cancel sets the dialog result before closing,
' and the caller then reads the read-only properties. Entwurfsnummer has to be set before the form
' loads, because the text is built only once at that point.
Imports galvolin.ui
Imports galvolin.common.xptrace
Imports galvolin.common.contracts

Namespace notariat.ui
Public Class frmNotUrkundeBemerkung

#Region "private Variablen"
    Private oXPTrace As XPTrace

    Private sAufrufer As String = String.Empty
    Private sUrkundeNr As String
    Private sAktenNr As String
    Private iEntwurfsNr As Integer

    Private iModus As UrkundeModus = UrkundeModus.UrkundeModus_Entwurf

#End Region
#Region "public Variablen/Eigenschaften"
    ReadOnly Property Modus As UrkundeModus
        Get
            Return CType(iModus, UrkundeModus)
        End Get
    End Property
    ReadOnly Property Bemerkung As String
        Get
            ' Leading and trailing spaces are removed, so the returned text can be shorter than
            ' what the box shows.
            Return txtBemerkung.Text.Trim()
        End Get
    End Property


    ReadOnly Property Aktennummer() As String
        Get
            Return sAktenNr
        End Get
    End Property

    ReadOnly Property Urkundenummer() As String
        Get
            Return sUrkundeNr
        End Get
    End Property

    Property Entwurfsnummer() As Integer
        Get
            Return iEntwurfsNr
        End Get
        Set(value As Integer)
            ' A negative draft number is stored as its absolute value, so -3 becomes 3.
            iEntwurfsNr = Math.Abs(value)
        End Set
    End Property

#End Region


#Region "Public enums"

    Public Enum UrkundeModus As Short
        UrkundeModus_Entwurf = 1
        UrkundeModus_Original = 2
    End Enum


#End Region

    Sub New(sAktenNummer As String, sUrkundenNummer As String, Optional iSpeicherModus As UrkundeModus = UrkundeModus.UrkundeModus_Entwurf,
            Optional sAufufInstanz As String = Nothing)

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        If sAufufInstanz IsNot Nothing Then
            sAufrufer = sAufufInstanz
        End If

        oXPTrace = New XPTrace(Name, &H100)

        ' Trace Einsprungsdatei/instanz anzeigen
        If (oXPTrace.RADebugFlag(XPtraceSysDebug.RADebugFENTRY)) Then
            oXPTrace.Monitor("New", sAufrufer)
        End If

        'daten merken
        sAktenNr = sAktenNummer
        sUrkundeNr = sUrkundenNummer
        iModus = iSpeicherModus
    End Sub

    Private Sub frmNotDruckdateiSpeichern_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Das Logo laden
        Me.Icon = Helper.GetActualIconWord(True)


        Dim sWerte As String

        ' If no draft number was set before loading, the text reads "Entwurf 0 zur Aktennr. …".
        If iModus = UrkundeModus.UrkundeModus_Entwurf Then
            sWerte = "Entwurf " & iEntwurfsNr.ToString & " zur Aktennr. " & sAktenNr & ", UR-Nr. " & sUrkundeNr
        Else
            sWerte = "Original Urkunde zur Aktennr. " & sAktenNr & ", UR-Nr. " & sUrkundeNr
        End If
        ' The text is cut to the box's MaxLength so the pre-fill never exceeds what the user could
        ' type. With a MaxLength of 20, only the first 20 characters are kept.
        txtBemerkung.Text = Strings.Left(sWerte, txtBemerkung.MaxLength)
    End Sub


    Private Sub XpsAbschluss1_ButtonAbbruchClick(sender As Object, e As EventArgs) Handles XpsAbschluss1.ButtonAbbruchClick

        ' The dialog result lets the caller tell a confirmed remark from an aborted one after the
        ' form closes.
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub XpsAbschluss1_ButtonOKClick(sender As Object, e As EventArgs) Handles XpsAbschluss1.ButtonOKClick

        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

End Class

End Namespace
