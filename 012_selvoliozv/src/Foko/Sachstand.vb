' Holds one Sachstand entry of a Foko: a type byte, a date, a balance and a remark, tied to its
' Foko through FokoId. The constructor starts with empty Guids, zero values and an empty remark,
' and Assign copies every property from another instance.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.Text

Namespace Foko

    ''' <summary>Repräsentiert die Daten einer Sachstands-Einheit.</summary>
    ''' <remarks></remarks>
    Public Class Sachstand

#Region "Member und Properties"
        Friend Property Id As Guid
        Friend Property FokoId As Guid

        Public Property SachstandTyp As Byte

        Public Property Datum As Date

        Public Property Saldo As Decimal

        Public Property Bemerkung As String
#End Region

#Region "Construction"
        Public Sub New()
            Me.Id = System.Guid.Empty
            Me.FokoId = System.Guid.Empty
            Me.SachstandTyp = 0
            ' Nothing for a Date is its default value, midnight on 1 January of year 1.
            Me.Datum = Nothing
            Me.Saldo = 0
            Me.Bemerkung = String.Empty
        End Sub

#End Region

#Region "Overrides"
        ''' <summary>
        ''' Returns the fixed text "Sachstand" whatever the property values are.
        ''' </summary>
        Public Overrides Function ToString() As String
            Dim result As New StringBuilder

            result.Append("Sachstand")

            Return result.ToString
        End Function
#End Region

#Region "Methoden"
        ''' <summary>
        ''' Copies Id and FokoId as well, so the target afterwards denotes the same record; a
        ''' Nothing source throws a NullReferenceException.
        ''' </summary>
        Public Sub Assign(ByVal source As Sachstand)
            Me.Id = source.Id
            Me.FokoId = source.FokoId
            Me.SachstandTyp = source.SachstandTyp
            Me.Datum = source.Datum
            Me.Saldo = source.Saldo
            Me.Bemerkung = source.Bemerkung
        End Sub
#End Region
    End Class
End Namespace
