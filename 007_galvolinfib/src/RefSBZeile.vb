' Holds one summary row per referat and SB. Each amount is kept both as formatted text for display
' and as a Decimal, which Browsable(False) hides from bound grids and property browsers.
Imports System.ComponentModel

Public Class RefSBZeile
    Public Property sReferat As String
    Public Property sSB As String

    Public Property sBrutto As String
    Public Property sMwSt As String
    Public Property sNetto As String
    Public Property sAnteil As String
    <Browsable(False)>
    Public Property cBrutto As Decimal
    <Browsable(False)>
    Public Property cNetto As Decimal
    <Browsable(False)>
    Public Property cMwst As Decimal
    <Browsable(False)>
    Public Property cAnteil As Decimal
    Public Sub New(sReferat As String, sSB As String, Brutto As Decimal, MwSt As Decimal, Netto As Decimal, Optional Anteil As Decimal = 0)
        Me.sSB = sSB
        ' A four-character referat keeps only its last two characters, so '0312' becomes '12'.
        If sReferat.Length = 4 Then
            sReferat = sReferat.Substring(2, 2)
        End If
        Me.sReferat = sReferat
        Me.sBrutto = toStringN2(Brutto)
        Me.sMwSt = toStringN2(MwSt)
        Me.sNetto = toStringN2(Netto)
        Me.sAnteil = toStringN2(Anteil)
        Me.cBrutto = Brutto
        Me.cMwst = MwSt
        Me.cNetto = Netto
        Me.cAnteil = Anteil
    End Sub
    ''' <summary>
    ''' Builds a label-only row in which every text field is empty and the Decimals stay at zero.
    ''' </summary>
    Public Sub New(sSB As String)
        Me.sSB = sSB
        Me.sReferat = ""
        Me.sBrutto = ""
        Me.sMwSt = ""
        Me.sNetto = ""
        Me.sAnteil = ""
    End Sub
End Class
