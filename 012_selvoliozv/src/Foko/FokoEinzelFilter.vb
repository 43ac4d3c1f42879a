' Holds the criteria for selecting receivable accounts and their files: a file filter, a date
' filter, a user list, optional address numbers and display options. The two Check overloads test
' a file record and an account, and an address number left at Nothing imposes no restriction.
' Assign copies another instance's settings into this one's existing sub-filters.
Imports System.Text
Imports galvolin.stm
Imports selvolio.zv.Core

Namespace Foko

    Public Class FokoEinzelFilter

        ''' <summary>
        ''' Read-only, so Assign must update these instances through their own Assign rather than
        ''' replace them.
        ''' </summary>
        Private ReadOnly _datumsfilter As DatumFilter
        Private ReadOnly _aktenfilter As AkteFilter
        Private _benutzer As ICollection(Of Integer)

        Public ReadOnly Property Datumsfilter As DatumFilter
            Get
                Return _datumsfilter
            End Get
        End Property

        Public ReadOnly Property Aktenfilter As AkteFilter
            Get
                Return _aktenfilter
            End Get
        End Property

        Public ReadOnly Property Benutzer As ICollection(Of Integer)
            Get
                Return _benutzer
            End Get
        End Property

        ''' <summary>
        ''' Nothing means Check applies no criterion for this value.
        ''' </summary>
        Public Property Mandant As Integer?
        Public Property Gläubiger As Integer?
        Public Property Schuldner As Integer?
        Public Property MitUnterkonten As Boolean
        Public Property SortierungAsc As Boolean
        Public Property DetailLevel As AnzeigeDetails

        ''' <summary>
        ''' init is only passed to the file filter. By default only the file filter and the
        ''' subaccount rule in the account check can reject anything.
        ''' </summary>
        Public Sub New(init As Boolean)

            _benutzer = New List(Of Integer)
            _aktenfilter = New AkteFilter(init)
            _datumsfilter = New DatumFilter()
            Mandant = Nothing
            Gläubiger = Nothing
            Schuldner = Nothing
            MitUnterkonten = False
            SortierungAsc = True
            DetailLevel = AnzeigeDetails.Allgemein
        End Sub

        Public Overrides Function ToString() As String

            Dim filterdisp = New StringBuilder()
            filterdisp.Append(_aktenfilter.ToString())
            filterdisp.AppendFormat(" {0}", If(MitUnterkonten, "mit Unterkonten", "ohne Unterkonten"))
            filterdisp.AppendFormat(", {0}", _datumsfilter)
            Return filterdisp.ToString()
        End Function

        Public Sub Assign(source As FokoEinzelFilter)

            Datumsfilter.Assign(source.Datumsfilter)
            Aktenfilter.Assign(source.Aktenfilter)
            Benutzer.FillFrom(source.Benutzer)

            Mandant = source.Mandant
            Gläubiger = source.Gläubiger
            Schuldner = source.Schuldner
            MitUnterkonten = source.MitUnterkonten
            SortierungAsc = source.SortierungAsc
            DetailLevel = source.DetailLevel
        End Sub

        ''' <summary>
        ''' The file filter runs first and short-circuits. A Mandant must match one participant that
        ''' also has the first-creditor role. For example, with Mandant 5 and participants (5,
        ''' debtor) and (7, first creditor), the file is rejected.
        ''' </summary>
        Public Function Check(akte As clsAkte) As Boolean

            If Not Aktenfilter.Check(akte) Then

                Return False
            End If

            If Mandant IsNot Nothing Then

                If (From c In akte.colAktenbeteiligte
                    Where c.lAdressnummer = Mandant.Value AndAlso
                          c.lBeteiligtenArt = RABeteiligtenArt.bGläubiger1).Count() = 0 Then

                    Return False
                End If
            End If

            Return True
        End Function

        ''' <summary>
        ''' Creditor and debtor are matched independently against the master-data lists, so both
        ''' must match when both are set.
        ''' </summary>
        Public Function Check(foko As Forderungskonto) As Boolean

            If Gläubiger IsNot Nothing Then

                If (From c In foko.Stammdaten.Gläubiger
                    Where c.Adressnummer = Gläubiger.Value).Count() = 0 Then

                    Return False
                End If
            End If

            If Schuldner IsNot Nothing Then

                If (From c In foko.Stammdaten.Schuldner
                    Where c.Adressnummer = Schuldner.Value).Count() = 0 Then

                    Return False
                End If
            End If

            ' In ImKopf mode, an account whose file number has a subaccount is excluded unless
            ' MitUnterkonten is set.
            If (Aktenfilter.Filterart = AkteFilter.FilterartType.ImKopf) AndAlso Not MitUnterkonten AndAlso
                Not String.IsNullOrEmpty(foko.ZvAktennummer.Unterkonto) Then

                Return False
            End If

            Return True
        End Function

        Public Enum AnzeigeDetails As Integer
            Allgemein = 0
            Detailliert = 1
        End Enum
    End Class
End Namespace
