' Models one row of an operating-result listing with a label, month and year texts, and hidden
' decimal values, plus an optional child list of ListBetriebsergebnisSalden rows. AddSaldo and
' AddSelektion both create that list on first use and append to it, and Salden returns Nothing
' until one of them has run. The decimal constructor fills both texts through toStringN2 even for
' zero, while AddSaldo converts only nonzero values.
Imports System.ComponentModel
Imports Newtonsoft.Json
Imports Selvolio.ZV.Settings
Imports talrevik.business.math.financial
Imports talrevik.business.stammdaten
Imports talrevik.central.global.definitions
Imports talrevik.central.routines
Imports talrevik.stm

Public Class ListBetriebsergebnis
    <DisplayName(" ")>
    Public Property Was As String = String.Empty
    Public Property Monat As String = String.Empty
    Public Property Jahr As String = String.Empty
    <Browsable(False)>
    Public Property cMonat As Decimal
    <Browsable(False)>
    Public Property cJahr As Decimal
    Dim _lstKontoSaldo As BindingList(Of ListBetriebsergebnisSalden) = Nothing

    ''' <summary>
    ''' Writes the converted texts back into the passed row, so the caller's object changes. A row
    ''' whose two decimals are both zero yields Nothing and adds no child. Example: cMonat 0 and
    ''' cJahr 1500 keep the existing Monat text, set Jahr from 1500 and append one child.
    ''' </summary>
    Public Function AddSaldo(ByVal saldo As ListBetriebsergebnis) As ListBetriebsergebnisSalden
        Dim saldon As ListBetriebsergebnisSalden = Nothing

        If _lstKontoSaldo Is Nothing Then
            _lstKontoSaldo = New BindingList(Of ListBetriebsergebnisSalden)
        End If

        If Not saldo.cMonat = 0 Then
            saldo.Monat = toStringN2(saldo.cMonat)
        End If
        If Not saldo.cJahr = 0 Then
            saldo.Jahr = toStringN2(saldo.cJahr)
        End If
        If Not saldo.cMonat = 0 OrElse Not saldo.cJahr = 0 Then
            saldon = New ListBetriebsergebnisSalden With {
            .Jahr = saldo.Jahr,
            .Monat = saldo.Monat,
            .Was = saldo.Was
        }
            _lstKontoSaldo.Add(saldon)
        End If

        Return saldon
    End Function

    Public Sub AddSelektion(ByVal saldo As ListBetriebsergebnis)

        If _lstKontoSaldo Is Nothing Then
            _lstKontoSaldo = New BindingList(Of ListBetriebsergebnisSalden)
        End If

        ' A Nothing argument still appends an entry, so each call adds exactly one item to the
        ' list.
        If saldo Is Nothing Then
            _lstKontoSaldo.Add(Nothing)
        Else
            _lstKontoSaldo.Add(New ListBetriebsergebnisSalden With {
                .Was = saldo.Was
            })
        End If
    End Sub

    Public ReadOnly Property Salden As BindingList(Of ListBetriebsergebnisSalden)
        Get
            Return _lstKontoSaldo
        End Get
    End Property

    Public Sub New(ByVal sWas As String, ByVal sMonat As String, ByVal sJahr As String)
        MyBase.New()
        Me.Was = sWas
        Me.Monat = sMonat
        Me.Jahr = sJahr

    End Sub

    Public Sub New(ByVal sWas As String, ByVal dMonat As Decimal, ByVal dJahr As Decimal)
        MyBase.New()
        Me.Was = sWas
        Me.cMonat = dMonat
        Me.cJahr = dJahr
        Me.Monat = toStringN2(dMonat)
        Me.Jahr = toStringN2(dJahr)
    End Sub

    Public Sub New()
        MyBase.New()
    End Sub
End Class
