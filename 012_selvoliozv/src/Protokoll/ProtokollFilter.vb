' Holds the criteria for choosing log entries and tests entries against them, building on the
' user, date and file-number filters inherited from FokoEinzelFilter. Check applies its tests in a
' fixed order and returns False at the first one that fails. A cancel flag and an event let a
' caller stop a running search through Cancel.
Imports System.Collections.Generic
Imports System.Linq
Imports selvolio.zv.Foko
Imports selvolio.zv.Core
Imports selvolio.zv.Akten

Namespace Protokoll

    Public Class ProtokollFilter
        Inherits FokoEinzelFilter

        Private ReadOnly _vorgänge As ICollection(Of ProtokollTypes.Aktion)

        Public ReadOnly Property Vorgänge As ICollection(Of ProtokollTypes.Aktion)
            Get
                Return _vorgänge
            End Get
        End Property

        Public Sub New(init As Boolean)
            MyBase.New(init)

            _vorgänge = New List(Of ProtokollTypes.Aktion)
        End Sub

        Public Sub Assign(source As ProtokollFilter)
            MyBase.Assign(source)

            ' Copies the action list after the base criteria, so the copy matches the source in
            ' both.
            Vorgänge.FillFrom(source.Vorgänge)
        End Sub

        Friend Function Check(item As ProtokollItem) As Boolean

            ' Benutzer
            If Benutzer.Any Then
                ' The user test runs only when the list has entries; an empty list means no
                ' restriction by user.
                If Not Benutzer.Contains(item.Benutzer) Then
                    Return False
                End If
            End If

            ' Datum
            If Not Datumsfilter.Check(item.Datum) Then
                Return False
            End If

            ' Aktennummer
            Dim foko = item.Foko
            ' When the file-number filter is unique and sub-accounts are excluded, an entry on a
            ' sub-account is rejected before the file filter is asked. For example, Unterkonto "2"
            ' fails here, while an empty Unterkonto goes on to Aktenfilter.Check.
            If Aktenfilter.Filterart = AkteFilter.FilterartType.Eindeutig AndAlso
            Not MitUnterkonten AndAlso
            Not String.IsNullOrEmpty(foko.Unterkonto) Then
                Return False
            End If
            If Not Aktenfilter.Check(foko) Then
                Return False
            End If

            Return True

        End Function

#Region "Cancel Processing API"

        Public Event OnCancelProcessing As Action(Of Object, EventArgs)

        Private _cancelPending As Boolean

        Public ReadOnly Property CancellationPending As Boolean
            Get
                Return _cancelPending
            End Get
        End Property

        ''' <summary>
        ''' Sets the flag before raising the event, so handlers already see CancellationPending as
        ''' True; the given sender is passed on to them.
        ''' </summary>
        Public Sub Cancel(sender As Object)
            _cancelPending = True
            RaiseEvent OnCancelProcessing(sender, EventArgs.Empty)
        End Sub

#End Region

    End Class

End Namespace
