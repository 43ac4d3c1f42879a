' Expense entries: the abstract Auslage holds only the expense type, which starts as and resets to
' Pauschale. RvgAuslage adds a label, an amount and a VV number, together with display, copy and
' validation logic. Clear resets the base first, and Assign clears before copying, so no field of
' the previous state survives a copy.
Imports System.Text

Namespace Gebühr
Public MustInherit Class Auslage
    Private _Auslagentyp As AuslagentypEnum
    Public Enum AuslagentypEnum
        Pauschale
        Weitere
    End Enum

    Public Property Auslagentyp() As AuslagentypEnum
        Get
            Return _Auslagentyp
        End Get
        Set(ByVal Value As AuslagentypEnum)
            _Auslagentyp = Value
        End Set
    End Property

    Public Sub New()
        Auslagentyp = AuslagentypEnum.Pauschale
    End Sub

    Public Overridable Sub Clear()
        Auslagentyp = AuslagentypEnum.Pauschale
    End Sub

End Class

Public Class RvgAuslage
    Inherits Auslage

    Private Const Währung As String = "€"

    Private _Bezeichnung As String
    Private _Betrag As Decimal
    Private _VvNr As String

    Public Property Bezeichnung() As String
        Get
            Return _Bezeichnung
        End Get
        Set(ByVal Value As String)
            _Bezeichnung = Value
        End Set
    End Property

    Public Property Betrag() As Decimal
        Get
            Return _Betrag
        End Get
        Set(ByVal Value As Decimal)
            _Betrag = Value
        End Set
    End Property

    Public Property VvNr() As String
        Get
            Return _VvNr
        End Get
        Set(ByVal Value As String)
            _VvNr = Value
        End Set
    End Property

    Public Sub New()
    End Sub

    Public Overrides Function ToString() As String
        ' Each row is a caption and a value, and rows with an empty value are skipped. Betrag
        ' always has text because of the currency sign. Example: label X, VV number 7002 and
        ' amount 20 give ": X, VV Nr.: 7002, Betrag: 20 €".
        Dim felder(,) As String = {{"", Bezeichnung}, {"VV Nr.", VvNr}, {"Betrag", String.Format("{0} {1}", Betrag, Währung)}}
        Dim sb As New StringBuilder()
        For i As Integer = 0 To felder.GetLength(0) - 1
            If Not String.IsNullOrEmpty(felder(i, 1)) Then
                sb.AppendFormat("{0}: {1}, ", felder(i, 0), felder(i, 1))
            End If
        Next
        If sb.Length > 0 Then
            ' Removes the ", " left after the last appended field.
            sb = sb.Remove(sb.Length - 2, 2)
        End If
        Return sb.ToString()
    End Function

    Public Overrides Sub Clear()
        MyBase.Clear()
        Bezeichnung = String.Empty
        Betrag = 0D
        VvNr = String.Empty
    End Sub

    Public Sub Assign(ByVal a As RvgAuslage)
        Clear()
        Auslagentyp = a.Auslagentyp
        Bezeichnung = a.Bezeichnung
        Betrag = a.Betrag
        VvNr = a.VvNr
    End Sub

    Public Enum ErrorIndexEnum
        NoError
        BetragFehlt
        BezeichnungUndVvNrFehlt
    End Enum

    ''' <summary>
    ''' errorText is written only on failure. On success the caller's value stays unchanged.
    ''' </summary>
    Public Function Validate(ByRef errorIndex As ErrorIndexEnum, ByRef errorText As String) As Boolean
        Dim betragFehlt As Boolean = (CDbl(Betrag) < 0.004999999999999)
        Dim isValid As Boolean
        Dim bezeichnungFehlt As Boolean = String.IsNullOrEmpty(Bezeichnung)
        Dim vvNrFehlt As Boolean = String.IsNullOrEmpty(VvNr)

        errorIndex = ErrorIndexEnum.NoError

        If betragFehlt Then
            ' An amount below the threshold with no label and no VV number is a completely empty
            ' row, and it counts as valid.
            If bezeichnungFehlt And vvNrFehlt Then
                isValid = True
            Else
                errorText = "Auslagenbetrag fehlt"
                errorIndex = ErrorIndexEnum.BetragFehlt
                isValid = False
            End If
        ElseIf bezeichnungFehlt AndAlso vvNrFehlt Then
            errorText = "Bezeichnung und VV Nr. der Auslage fehlen"
            errorIndex = ErrorIndexEnum.BezeichnungUndVvNrFehlt
            isValid = False
        Else
            isValid = True
        End If

        Return isValid
    End Function

End Class
End Namespace
