' Defines an obsolete combo box over a list of Sachbearbeiter entries. SachbearbeiterArt picks
' which of the three shorthands of each entry is used: Compare uses it when SortOrder is
' SBKuerzel, and SachbearbeiterOK uses it when checking the typed text against the list.
' BorderStyle translates between the Windows Forms enum and the base control's border and
' appearance settings. The constructor switches on the first entry and multi-select before
' InitializeComponent.
Imports System.ComponentModel

Namespace ui
    <System.ComponentModel.Description("SELVOLIO NET SachbearbeiterComboBox")>
    <Obsolete("Bitte benutzen Sie die XPSachbearbeiterCombo aus der talrevik.business.stammdaten.ui.dll (namespace: galvolin.stm.ui) - Hintergrund: dieses Control ist stark fehlerhaft und wird darum komplett ersetzt.")>
    Public Class OBSOLETE_XPSachbearbeiterCombo
        Private m_SachbearbeiterArt As EnumSachbearbeiterArt

        ''' <summary>
        ''' This is the one list read by both Compare and SachbearbeiterOK. It is created with the
        ''' control.
        ''' </summary>
        Private sachbearbeiterListe As Sachbearbeiter.colSachbearbeiter = New Sachbearbeiter.colSachbearbeiter(True)

        ''' <summary>
        ''' This value chooses the key in Compare. It defaults to Keine (0), for which Compare
        ''' returns 0 for every pair.
        ''' </summary>
        Private sort_order As EnumSachbearbeiterSortOrder

        ''' <summary>
        ''' Returns -1 when a's key is greater than b's, 0 when they are equal and 1 otherwise, so a
        ''' sort using it puts larger keys first; e.g. keys "B A" and "A B" give -1. The key is
        ''' "Name Vorname", "Vorname Name" or the shorthand chosen by m_SachbearbeiterArt.
        ''' </summary>
        Public Function Compare(ByVal a As Sachbearbeiter.clsSachbearbeiter, ByVal b As Sachbearbeiter.clsSachbearbeiter) As Integer
            Try
                Select Case sort_order
                    Case EnumSachbearbeiterSortOrder.NameVorname
                        If a.Name & " " & a.Vorname > b.Name & " " & b.Vorname Then Return -1
                        ' This line is reached only when a's key is not greater, so >= is true
                        ' here exactly when the keys are equal.
                        If a.Name & " " & a.Vorname >= b.Name & " " & b.Vorname Then Return 0
                        Return 1
                    Case EnumSachbearbeiterSortOrder.VornameName
                        If a.Vorname & " " & a.Name > b.Vorname & " " & b.Name Then Return -1
                        If a.Vorname & " " & a.Name >= b.Vorname & " " & b.Name Then Return 0
                        Return 1
                    Case EnumSachbearbeiterSortOrder.SBKuerzel
                        Select Case m_SachbearbeiterArt
                            Case EnumSachbearbeiterArt.NormalerSachbearbeiter
                                If a.AktenSachbearbeiter > b.AktenSachbearbeiter Then Return -1
                                If a.AktenSachbearbeiter >= b.AktenSachbearbeiter Then Return 0
                                Return 1
                            Case EnumSachbearbeiterArt.WiedervorlagenSachbearbeiter
                                If a.WiedervorlagenSachbearbeiter > b.WiedervorlagenSachbearbeiter Then Return -1
                                If a.WiedervorlagenSachbearbeiter >= b.WiedervorlagenSachbearbeiter Then Return 0
                                Return 1
                            Case EnumSachbearbeiterArt.KalenderSachbearbeiter
                                If a.KalenderSachbearbeiter > b.KalenderSachbearbeiter Then Return -1
                                If a.KalenderSachbearbeiter >= b.KalenderSachbearbeiter Then Return 0
                                Return 1
                        End Select
                End Select
            Catch e As Exception
                Return 0
            End Try
            ' Keine, and any Art without a case above, fall through to here and compare as equal.
            Return 0
        End Function

        Public Enum EnumSachbearbeiterArt
            NormalerSachbearbeiter = 0
            WiedervorlagenSachbearbeiter = 1
            KalenderSachbearbeiter = 2
        End Enum

        Public Enum EnumSachbearbeiterSortOrder
            Keine = 0
            NameVorname = 1
            VornameName = 2
            SBKuerzel = 3
        End Enum

        <System.ComponentModel.Description("Gibt zurück, wie der Rahmen dargestellt wird."), System.ComponentModel.Category("galvolin.ui")>
        Public Overloads Property BorderStyle As System.Windows.Forms.BorderStyle
            Get
                ' Only None and Single are recognised. Any other base border value reads back as
                ' Fixed3D.
                Select Case MyBase.BorderStyle
                    Case galvolin.ui.XPCombo.enumBorderStyle.None
                        Return System.Windows.Forms.BorderStyle.None
                    Case galvolin.ui.XPCombo.enumBorderStyle.[Single]
                        Return System.Windows.Forms.BorderStyle.FixedSingle
                    Case Else
                        Return System.Windows.Forms.BorderStyle.Fixed3D
                End Select
            End Get

            Set(ByVal value As System.Windows.Forms.BorderStyle)
                ' FixedSingle and Fixed3D both keep a single base border and differ only in
                ' Appearance. None changes the border alone and leaves Appearance as it was.
                Select Case value
                    Case System.Windows.Forms.BorderStyle.FixedSingle
                        MyBase.BorderStyle = galvolin.ui.XPCombo.enumBorderStyle.[Single]
                        MyBase.Appearance = galvolin.ui.XPCombo.enumComboAppearance.[Single]
                    Case System.Windows.Forms.BorderStyle.None
                        MyBase.BorderStyle = galvolin.ui.XPCombo.enumBorderStyle.None
                    Case System.Windows.Forms.BorderStyle.Fixed3D
                        MyBase.BorderStyle = galvolin.ui.XPCombo.enumBorderStyle.[Single]
                        MyBase.Appearance = galvolin.ui.XPCombo.enumComboAppearance.Fixed3D
                End Select
            End Set
        End Property

        ''' <summary>
        ''' Forwards to the base unchanged. It is redeclared to carry the description, default and
        ''' category shown in the designer.
        ''' </summary>
        <System.ComponentModel.Description("Gibt zurück oder legt fest, ob der erste Eintrag ""Alle .."" ist."), DefaultValue(True), System.ComponentModel.Category("galvolin.ui")>
        Public Overloads Property ErsterEintragAlle As Boolean
            Get
                Return MyBase.ErsterEintragAlle
            End Get

            Set(ByVal value As Boolean)
                MyBase.ErsterEintragAlle = value
            End Set
        End Property

        ''' <summary>
        ''' Passes straight through to the base; only the designer attributes differ.
        ''' </summary>
        <System.ComponentModel.Description("Gibt zurück oder legt fest, ob MultiSelect aktiv ist."), DefaultValue(True), System.ComponentModel.Category("galvolin.ui")>
        Public Overloads Property MultiSelect As Boolean
            Get
                Return MyBase.MultiSelect
            End Get

            Set(ByVal value As Boolean)
                MyBase.MultiSelect = value
            End Set
        End Property

        ''' <summary>
        ''' Setting this only stores the value. Compare reads it again on every call.
        ''' </summary>
        <System.ComponentModel.Description("Gibt zurück oder legt fest, die Sortierreihenfolge auf der Oberfläche."), DefaultValue(EnumSachbearbeiterSortOrder.Keine), System.ComponentModel.Category("galvolin.ui")>
        Public Property SortOrder As EnumSachbearbeiterSortOrder
            Get
                Return sort_order
            End Get

            Set(ByVal value As EnumSachbearbeiterSortOrder)
                sort_order = value
            End Set
        End Property

        ''' <summary>
        ''' True as soon as Text exactly equals the shorthand of the current kind for any list
        ''' entry. An empty list, or no match, gives False.
        ''' </summary>
        <System.ComponentModel.Description("Gibt zurück, ob der eingegebene Sachbearbeiter okay ist."), System.ComponentModel.Category("galvolin.ui")>
        Public ReadOnly Property SachbearbeiterOK As Boolean
            Get
                For Each sb As Sachbearbeiter.clsSachbearbeiter In sachbearbeiterListe
                    Select Case m_SachbearbeiterArt
                        Case EnumSachbearbeiterArt.NormalerSachbearbeiter
                            If Text = sb.AktenSachbearbeiter Then Return True
                        Case EnumSachbearbeiterArt.WiedervorlagenSachbearbeiter
                            If Text = sb.WiedervorlagenSachbearbeiter Then Return True
                        Case EnumSachbearbeiterArt.KalenderSachbearbeiter
                            If Text = sb.KalenderSachbearbeiter Then Return True
                    End Select
                Next
                Return False
            End Get
        End Property

        ''' <summary>
        ''' The value is stored only when it changes, and nothing is refreshed. SachbearbeiterOK and
        ''' Compare use the new kind from their next call on.
        ''' </summary>
        <System.ComponentModel.Description("Gibt zurück oder legt fest, welche Sachbearbeiter-Kürzel beachtet und angezeigt werden."), System.ComponentModel.Category("galvolin.ui")>
        Public Property SachbearbeiterArt As EnumSachbearbeiterArt
            Get
                Return m_SachbearbeiterArt
            End Get

            Set(ByVal value As EnumSachbearbeiterArt)
                If m_SachbearbeiterArt <> value Then
                    m_SachbearbeiterArt = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' The defaults go through the shadowing properties and are set before InitializeComponent.
        ''' </summary>
        Public Sub New()
            MyBase.New()

            ErsterEintragAlle = True
            MultiSelect = True
            MyBase.ErsterEintragAlleText = "Alle" & vbTab & "Sachbearbeiter"

            ' This call is required by the Windows Form Designer.
            InitializeComponent()
        End Sub
    End Class
End Namespace
