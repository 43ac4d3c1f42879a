' Holds letter salutations. The constructor passes the list to BriefanredenLesen to fill it.
' AddCls appends a copy of a salutation, assigning a new ID if needed, and raises bGeändert.
#Region "classes"

Class colAnSpBriefanreden
    Inherits List(Of clsAnSpBriefAnrede)


    ''' <summary>
    ''' Fügt eine Briefanrede hinzu und vergibt bei Bedarf eine neue ID
    ''' </summary>        
    Public Function AddCls(ByRef Briefanrede As clsAnSpBriefAnrede) As clsAnSpBriefAnrede

        Dim lID As Integer

        ' An ID of zero or less counts as missing. The new ID is the largest ID plus one: IDs 3
        ' and 7 give 8, and an empty list gives 1.
        If Briefanrede.lID <= 0 Then

            lID = 0
            For i = 0 To Me.Count - 1
                If Me.Item(i).lID > lID Then lID = Me.Item(i).lID
            Next
            lID += 1

        End If

        Dim ltmpBriefanrede As New clsAnSpBriefAnrede

        With ltmpBriefanrede
            .sBezeichnung = Briefanrede.sBezeichnung
            .bStandartWert = Briefanrede.bStandartWert

            If Briefanrede.lID > 0 Then
                .lID = Briefanrede.lID
            Else
                .lID = lID
            End If

            .bGeändert = Briefanrede.bGeändert

        End With

        m_bGeändert = True
        ' Für DB-Zurückschreibung merken
        Me.Add(ltmpBriefanrede)
        ' Returns the argument, not the added copy, so the argument keeps its old ID.
        Return Briefanrede

    End Function

    Dim m_bGeändert As Boolean
    Property bGeändert() As Boolean
        Get
            bGeändert = m_bGeändert
        End Get
        Set(ByVal Value As Boolean)
            m_bGeändert = Value
        End Set
    End Property

    Public Sub New()
        'Collection mit Werten füllen
        Call BriefanredenLesen(Me)
    End Sub


End Class

#End Region
