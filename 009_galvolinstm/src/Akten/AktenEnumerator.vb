' Walks a range of case numbers as strings from a start number to an end number, optionally
' including the sub-files of each main case. The constructor parses both bounds into
' clsAktennummer objects and asks clsAktenroutinen for the highest running number of the starting
' year. When sub-files are wanted, it also loads the sub-file numbers of the first case through
' AdrInAkte. MoveNext advances one shared _Current object in place: first through the loaded
' sub-files, then to the next running number, and after the year's last number to running number 1
' of the following year. Current formats _Current on each read, so callers see the state left by
' the last MoveNext.
Imports galvolin.rm.vertrauensstellungen.datenhaltung

Namespace Akten

    ''' <summary>
    ''' Enumerator um durch die Akten zu iterieren
    ''' </summary>
    Public Class AktenEnumerator
        Implements IEnumerator(Of String)
        ''' <summary>
        ''' Highest running number of the year held in _Current; once _Current reaches it, MoveNext
        ''' rolls over to the next year.
        ''' </summary>
        Dim _LetzteAktenNr As Integer
        Dim _Current As clsAktennummer
        Dim _VonAkte As clsAktennummer
        Dim _BisAkte As clsAktennummer
        Dim _AktenUtils As clsAktenroutinen
        ''' <summary>
        ''' True until the first MoveNext, which then only compares the start with the end and does
        ''' not advance, so the start number itself is returned first.
        ''' </summary>
        Dim _Init As Boolean
        Dim _MitUnterakten As Boolean
        ''' <summary>
        ''' Next position in _Unterakten, or -1 when sub-files are off. Example: with sub-files 1
        ''' and 2, the next two advances set sub-file 1 and then 2 before the running number moves
        ''' on.
        ''' </summary>
        Dim _UaIndex As Integer
        Dim _Unterakten() As Integer

        Public ReadOnly Property StartJahr As Integer
            Get
                Return _VonAkte.Jahrgang
            End Get
        End Property

        Public ReadOnly Property EndJahr As Integer
            Get
                Return _BisAkte.Jahrgang
            End Get
        End Property

        Public ReadOnly Property AktuellesJahr As Integer
            Get
                Return _Current.Jahrgang
            End Get
        End Property

        ''' <summary>
        ''' Instanziert einen neuen AktenEnumerator
        ''' </summary>
        ''' <param name="vonAkte">Erste Akte die gelesen werden soll.</param>
        ''' <param name="bisAkte">Letzte Akte die gelesen werden soll.</param>
        ''' <param name="unteraktenEinschließen">Falls True werden auch Unterakten zurückgegeben</param>
        Public Sub New(vonAkte As String, bisAkte As String, Optional unteraktenEinschließen As Boolean = False)

            _VonAkte = New clsAktennummer(vonAkte)
            _BisAkte = New clsAktennummer(bisAkte)
            _Current = New clsAktennummer(vonAkte)
            _MitUnterakten = unteraktenEinschließen
            _AktenUtils = New clsAktenroutinen()
            _LetzteAktenNr = _AktenUtils.AktenDLL_LieferLetzteAktenNr(_Current.Jahrgang)
            If _MitUnterakten Then
                _Unterakten = Me.GetUnterakten(Me.Current)
                _UaIndex = 0
            Else
                _UaIndex = -1
            End If
            _Init = True
        End Sub

        ''' <summary>
        ''' Gibt das aktuelle Object zurück.
        ''' </summary>
        Public ReadOnly Property Current As String Implements IEnumerator(Of String).Current
            Get
                Return (_Current.GetAktennummerMitUnterakte())
            End Get
        End Property

        Private ReadOnly Property CurrentObj As Object Implements IEnumerator.Current
            Get
                Return (Me.Current)
            End Get
        End Property

        ''' <summary>
        ''' Zum nächsten Element navigieren.
        ''' </summary>
        Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
            If (_Init) Then
                _Init = False
                Return (_Current.CompareTo(_BisAkte) <= 0)
            Else
                'Check if bis
                If (_Current.CompareTo(_BisAkte) >= 0) Then
                    ' The end check runs before advancing, so the end number is the last value
                    ' returned, and nothing follows once _Current equals or passes it.
                    Return (False)
                End If

                ' Sub-files of the current main case are visited before the next running number is
                ' taken.
                If _MitUnterakten AndAlso _UaIndex < _Unterakten.Length Then
                    _Current.UnteraktenNummer = _Unterakten(_UaIndex)
                    _UaIndex += 1
                ElseIf _Current.LaufendeNummer < _LetzteAktenNr Then
                    'Next Aktenummer
                    _Current.LaufendeNummer += 1
                    If _MitUnterakten Then
                        _Unterakten = Me.GetUnterakten(Me.Current)
                        _UaIndex = 0
                    End If
                Else
                    'Next Jahr
                    _Current.LaufendeNummer = 1
                    ' The running number restarts at 1, and the new year's limit is fetched so
                    ' that the following comparisons use it.
                    _Current.Jahrgang += 1
                    _LetzteAktenNr = _AktenUtils.AktenDLL_LieferLetzteAktenNr(_Current.Jahrgang)
                End If
                Return (True)
            End If
        End Function

        Public Sub Reset() Implements IEnumerator.Reset
            clsAktennummerZV.Assign(_Current, _VonAkte)
        End Sub

        ''' <summary>
        ''' Collects the sub-file numbers that AdrInAkte reports for the given main case into an
        ''' array. An empty result makes MoveNext go straight to the next running number.
        ''' </summary>
        Private Function GetUnterakten(akte As String) As Integer()
            Dim r As IList(Of Integer) = New List(Of Integer)
            Dim k As AdrInAkte = New AdrInAkte()
            For Each ua As adrAkte In k.Get_UnteraktenZurHauptAkte(akte)
                r.Add(ua.Unterakte)
            Next
            Return r.ToArray()
        End Function

#Region "IDisposer"

        ' Zur Erkennung überflüssiger Aufrufe
        Private disposedValue As Boolean

        ' IDisposable
        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not Me.disposedValue Then
            End If
            Me.disposedValue = True
        End Sub

        ' Diese Codezeile fügen Sie hinzu, um das Dispose-Muster richtig zu implementieren.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Ändern Sie diesen Code nicht. Fügen Sie Bereinigungscode in Dispose(disposing As Boolean) oben ein.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

#End Region
    End Class
End Namespace
