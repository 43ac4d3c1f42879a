' Abstract base declaring the persistence operations a concrete store must provide. These cover
' saving and updating OPBuchSatz main records and OPBuchTeilSatz partial records, fetching one
' record by RgNr, reading a filtered COPSatz list and undoing a Mahnlauf. The constructor gives
' listOPItem an empty list, while OPBuchsatz starts as Nothing until a subclass or caller sets it.
Imports System.Collections.Generic
Imports galvolin.fib.Fibu
Imports galvolin.fib.Rechnungen.clsRechnungen

Namespace OPliste
    Public MustInherit Class OPData
        ''' <summary>
        ''' Both public fields are excluded from XML serialization, so a serialized subclass carries
        ''' neither the loaded list nor the current record.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnore()>
        Public listOPItem As List(Of COPSatz)

        <System.Xml.Serialization.XmlIgnore()>
        Public OPBuchsatz As OPBuchSatz

        Public Event message(ByVal text As String, ByVal msgIcon As System.Windows.Forms.MessageBoxIcon)

        ''' <summary>
        ''' Handles the class's own message event with an empty body; other handlers attached to the
        ''' event still receive every raised message.
        ''' </summary>
        Private Sub OPData_message(ByVal text As String, ByVal msgIcon As System.Windows.Forms.MessageBoxIcon) Handles Me.message

        End Sub

        Public MustOverride Function SaveNew_OP(ByVal OPSatz As OPBuchSatz) As String
        Public MustOverride Function SaveNew_TeilOP(ByVal RgNr As String, ByVal OPTeilsatz As OPBuchTeilSatz) As Boolean
        Public MustOverride Function Update_TeilOP(ByVal RgNr As String, ByVal OPTeilsatz As OPBuchTeilSatz) As Boolean
        Public MustOverride Function Update_OPHauptsatz(ByVal opsatz As OPBuchSatz) As Boolean
        Public MustOverride Function Get_OPsatz(ByVal RgNr As String) As OPBuchSatz
        Friend MustOverride Function Read_OPliste(ByVal Filter As clsFilter, ByVal Anzeigeart As OPFunktionen.eAnzeigeart) As List(Of COPSatz)
        Public Sub New()
            listOPItem = New List(Of COPSatz)

        End Sub

        Public MustOverride Function Mahnlauf_Undo() As Boolean

    End Class

End Namespace
