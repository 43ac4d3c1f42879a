Namespace Nummernkreise
    ''' <summary>
    ''' One number range of pr\ablnum.txt: the clerks (SBs) it belongs to, its filing range and its attachment range.
    ''' </summary>
    Public Class Nummernkreis
        Public Property Nr As Integer
        Public Property SBs As List(Of String)
        Public Property AblageStartNr As Integer
        Public Property AblageEndNr As Integer
        Public Property AnlageStartNr As Integer
        Public Property AnlageEndNr As Integer

        Public Sub New(nr As Integer, sbs As List(Of String), ablageStartNr As Integer, ablageEndNr As Integer, Optional anlageStartNr As Integer = 0, Optional anlageEndNr As Integer = 0)
            Me.Nr = nr
            Me.SBs = If(sbs, New List(Of String))
            Me.AblageStartNr = ablageStartNr
            Me.AblageEndNr = ablageEndNr
            Me.AnlageStartNr = anlageStartNr
            Me.AnlageEndNr = anlageEndNr
        End Sub

        Public Sub AddSB(sb As String)
            If Not SBs.Contains(sb) Then SBs.Add(sb)
        End Sub
    End Class

    ''' <summary>The number ranges by their number.</summary>
    Public Class Nummernkreise
        Inherits Dictionary(Of Integer, Nummernkreis)
    End Class
End Namespace
