' Represents one log entry: which user changed which file, on what date, with which action and
' booking kind, and from which program, plus a list of field-level details. Assign copies the
' scalar properties and replaces the detail list with clones of the source's details. The copy's
' details can therefore be edited without touching the source. Clone builds a new entry through
' Assign.
Imports System
Imports System.Collections.Generic
Imports selvolio.zv.Definitions
Imports selvolio.zv.Akten
Imports selvolio.zv.Zahlungen
Imports System.Text
Imports selvolio.zv.Forderungen

Namespace Protokoll

    Public Class ProtokollItem
        Implements ICloneable

        Public Property Id As Integer = 0
        Public Property Foko As ZvAktennummer = Nothing
        Public Property Datum As Date = Date.Today
        Public Property Benutzer As Integer = 0
        Public Property Vorgang As ProtokollTypes.Aktion = ProtokollTypes.Aktion.Unbekannt
        Public Property Buchungsart As ProtokollTypes.Buchungsart = ProtokollTypes.Buchungsart.Unbekannt
        Public Property Programm As String = String.Empty

        ''' <summary>
        ''' Reached only through Details, which returns the list itself, so callers add and remove
        ''' details directly.
        ''' </summary>
        Private ReadOnly _details As New List(Of ProtokollDetail)

        Public ReadOnly Property Details As IList(Of ProtokollDetail)
            Get
                Return _details
            End Get
        End Property

        ''' <summary>
        ''' Gives the id and the action, so a new entry with Id 17 prints as "17 Unbekannt".
        ''' </summary>
        Public Overrides Function ToString() As String
            Dim builder As New StringBuilder
            builder.AppendFormat("{0} ", Id)
            builder.AppendFormat("{0}", Vorgang)
            Return builder.ToString
        End Function

        Public Sub Assign(source As ProtokollItem)
            Id = source.Id
            ' Assigned directly without cloning, unlike the details below.
            Foko = source.Foko
            Datum = source.Datum
            Benutzer = source.Benutzer
            Vorgang = source.Vorgang
            Buchungsart = source.Buchungsart
            Programm = source.Programm

            ' Cleared first so the target ends with exactly the source's details instead of having
            ' them appended to its own.
            _details.Clear()
            _details.AddRange(source._details.
            ConvertAll(Of ProtokollDetail)(
            Function(d)
                Return CType(d.Clone(), ProtokollDetail)
            End Function)
            )

        End Sub

        Public Function Clone() As Object Implements System.ICloneable.Clone
            Dim item As New ProtokollItem
            item.Assign(Me)
            Return item
        End Function

    End Class

End Namespace
