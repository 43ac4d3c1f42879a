' Provides one shared catalog of calculation text-module entries, grouped into three lists of
' name/description pairs: free variables, predefined variables, and formatting/calculation
' operators. The private constructor builds the lists from three two-column string tables through
' InitTBS, so the order of the lists fixes the indexes used by TBSListe. Callers reach the object
' only through Instance, which creates it on first use. Dispose empties the lists and clears the
' shared reference, so the next Instance call builds a fresh catalog.
Imports System


Namespace Textbausteine

    Public NotInheritable Class clsTBSRechnen
        Implements ITextbausteine, IDisposable

        ''' <summary>
        ''' Shared single instance returned by Instance; Dispose sets it back to Nothing.
        ''' </summary>
        Private Shared oInstance As clsTBSRechnen

        Private oTBSListe As List(Of clsTBSListe)

        ''' <summary>
        ''' Each table has two columns: column 0 holds the entry name and column 1 its description,
        ''' and the Init functions rely on this width.
        ''' </summary>
        Private oFreiVariablen(,) As String
        Private oVordefVariablen(,) As String
        Private oFormatOperatoren(,) As String

        ''' <summary>
        ''' Instanz von clsTBSRechnen
        ''' </summary>
        Public Shared ReadOnly Property Instance() As clsTBSRechnen
            Get
                ' The object is created lazily on first access, and again after Dispose has reset
                ' the shared field.
                If oInstance Is Nothing Then
                    oInstance = New clsTBSRechnen
                End If
                Return oInstance
            End Get
        End Property

        ''' <summary>
        ''' TBSList
        ''' </summary>
        Public ReadOnly Property TBSListe(ByVal iIndex As Integer) As clsTBSListe Implements ITextbausteine.TBSListe
            Get
                Dim oTBSListe As clsTBSListe = Nothing
                ' Only the upper bound is checked, so an index at or beyond Count, such as 3 with
                ' the three built lists, returns Nothing instead of raising an exception.
                If iIndex < Me.oTBSListe.Count Then
                    oTBSListe = Me.oTBSListe.Item(iIndex)
                End If
                Return oTBSListe
            End Get
        End Property

        ''' <summary>
        ''' TBSCount
        ''' </summary>
        Public ReadOnly Property TBSListCount() As Integer Implements ITextbausteine.TBSListCount
            Get
                Return oTBSListe.Count
            End Get
        End Property

        ''' <summary>
        ''' Konstruktor
        ''' </summary>
        Private Sub New()
            ' The free names run from e1 to e19 plus e27, and e27 is absent from the predefined
            ' table, so the two variable lists share no name.
            Me.oFreiVariablen = New String(,) _
            {{"e1", "e1 freie Variable"},
             {"e2", "e2 freie Variable"},
             {"e3", "e3 freie Variable"},
             {"e4", "e4 freie Variable"},
             {"e5", "e5 freie Variable"},
             {"e6", "e6 freie Variable"},
             {"e7", "e7 freie Variable"},
             {"e8", "e8 freie Variable"},
             {"e9", "e9 freie Variable"},
             {"e10", "e10 freie Variable"},
             {"e11", "e11 freie Variable"},
             {"e12", "e12 freie Variable"},
             {"e13", "e13 freie Variable"},
             {"e14", "e14 freie Variable"},
             {"e15", "e15 freie Variable"},
             {"e16", "e16 freie Variable"},
             {"e17", "e17 freie Variable"},
             {"e18", "e18 freie Variable"},
             {"e19", "e19 freie Variable"},
             {"e27", "e27 freie Variable"}}
            Me.oVordefVariablen = New String(,) _
            {{"e20", "RA-Gebühr"},
             {"e21", "Anzahl Auftraggeber (für Gebührenerhöhung)"},
             {"e22", "Umsatzsteuer (Prozent)"},
             {"e23", "Umsatzsteuer (Faktor)"},
             {"e24", "Umrechnungsfaktor EURO"},
             {"e25", "Gebühr nach Kostenordnung"},
             {"e26", "Gebühr nach Gerichtskostentabelle"},
             {"e28", "Hebegebühr RA"},
             {"e29", "Hebegebühr Notar"},
             {"e30", "Aufrundung auf eine Nachkommastelle"}}
            ' Rows with an empty name and description become blank entries between the operator
            ' groups in the resulting list.
            Me.oFormatOperatoren = New String(,) _
            {{"&&*", "Rechenblock beginnen"},
             {"&&#", "Alle Variablen auf Null zurück setzen"},
             {"()", "Rechenanweisung sichtbar"},
             {"!!", "Rechenanweisung unsichtbar"},
             {"!if!!!", "Wenn/Dann-Bedingung"},
             {"", ""},
             {"$", "Formatierungszeichen"},
             {".", "Rechenzeile nach Berechnung löschen"},
             {"", ""},
             {"=", "Zuweisung / Bedingung gleich"},
             {"><", "Bedingung ungleich"},
             {"<", "Bedingung kleiner als"},
             {"<=", "Bedingung kleiner als oder gleich"},
             {">", "Bedingung größer als"},
             {">=", "Bedingung größer als oder gleich"},
             {"", ""},
             {"+", "Rechenanweisung Addition"},
             {"-", "Rechenanweisung Subtraktion"},
             {"*", "Rechenanweisung Multiplikation"},
             {"/", "Rechenanweisung Division, Ergebnis gerundet"},
             {"\", "Rechenanweisung Division, Ergebnis ungerundet"}}
            Me.oTBSListe = New List(Of clsTBSListe)
            Me.InitTBS()
        End Sub

        ''' <summary>
        ''' Variablen initialisieren
        ''' </summary>
        Private Sub InitTBS()
            ' The order of the Add calls fixes the indexes: 0 is free variables, 1 is predefined
            ' variables and 2 is formatting/operators.
            Me.oTBSListe.Add(Me.InitFreieVariablen())
            Me.oTBSListe.Add(Me.InitVordefVariablen())
            Me.oTBSListe.Add(Me.InitFormatOperatoren())
        End Sub

        ''' <summary>
        ''' Initialisiert die Freien Variablen
        ''' </summary>
        Private Function InitFreieVariablen() As clsTBSListe
            Dim oListe As New clsTBSListe("Freie Variablen")
            Dim oTBS As clsTBS
            Dim sName As String
            Dim sBez As String
            Dim i As Integer
            ' Length counts every cell, so halving it gives the row count: 20 rows times 2 columns
            ' gives 40, 40 / 2 = 20, and the loop runs from 0 to 19. The / operator yields a
            ' Double, which is why CInt is needed.
            For i = 0 To CInt(Me.oFreiVariablen.Length / 2) - 1
                sName = Me.oFreiVariablen(i, 0)
                sBez = Me.oFreiVariablen(i, 1)
                oTBS = New clsTBS(sName, sBez)
                oListe.Add(oTBS)
            Next i
            Return oListe
        End Function

        ''' <summary>
        ''' Initialisiert die Vordefinierten Variablen
        ''' </summary>
        Private Function InitVordefVariablen() As clsTBSListe
            Dim oListe As New clsTBSListe("Vordefinierte Variablen")
            Dim oTBS As clsTBS
            Dim sName As String
            Dim sBez As String
            Dim i As Integer
            ' The row count is derived the same way: 10 rows give a Length of 20 and indexes 0 to
            ' 9.
            For i = 0 To CInt(Me.oVordefVariablen.Length / 2) - 1
                sName = Me.oVordefVariablen(i, 0)
                sBez = Me.oVordefVariablen(i, 1)
                oTBS = New clsTBS(sName, sBez)
                oListe.Add(oTBS)
            Next i
            Return oListe
        End Function

        ''' <summary>
        ''' Initialisiert die Formate-Operatoren
        ''' </summary>
        Private Function InitFormatOperatoren() As clsTBSListe
            Dim oListe As New clsTBSListe("Formatierungen/Operatoren")
            Dim oTBS As clsTBS
            Dim sName As String
            Dim sBez As String
            Dim i As Integer
            ' The 21 rows, blank ones included, give a Length of 42 and indexes 0 to 20.
            For i = 0 To CInt(Me.oFormatOperatoren.Length / 2) - 1
                sName = Me.oFormatOperatoren(i, 0)
                sBez = Me.oFormatOperatoren(i, 1)
                oTBS = New clsTBS(sName, sBez)
                oListe.Add(oTBS)
            Next i
            Return oListe
        End Function

#Region " Destruktor "

        Private disposedValue As Boolean

        ''' <summary>
        ''' Dispose
        ''' </summary>
        ''' <param name="disposing"></param>
        Protected Sub Dispose(ByVal disposing As Boolean)
            ' The disposedValue guard makes repeated calls do nothing, and the flag is set even
            ' when disposing is False.
            If Not Me.disposedValue Then
                If disposing Then
                    If Not Me.oTBSListe Is Nothing Then
                        Me.oTBSListe.Clear()
                        ' Once the list is released, callers must obtain a new object through
                        ' Instance to read entries again.
                        Me.oTBSListe = Nothing
                    End If
                    ' Neue Instanzierung erzwingen
                    oInstance = Nothing
                    ' Forces a full garbage collection right after the references are released.
                    System.GC.Collect()
                End If
            End If
            Me.disposedValue = True
        End Sub

        ''' <summary>
        ''' Dispose
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            Me.Dispose(True)
            ' Tells the runtime not to run a finalizer for this object, because cleanup has
            ' already happened.
            System.GC.SuppressFinalize(Me)
        End Sub

#End Region

    End Class

End Namespace
