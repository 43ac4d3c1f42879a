' Holds a letterhead's number and description and offers both joined by a single space for
' display.
Namespace KTV.Briefköpfe

    Public Class KTVBriefkopf

        Property Nummer As Integer

        Property Bezeichnung As String

        Public Sub New(ByVal nummer As Integer, ByVal bezeichnung As String)
            Me.Nummer = nummer
            Me.Bezeichnung = bezeichnung
        End Sub

        Public ReadOnly Property NummerUndBezeichnung As String
            Get
                ' For example, Nummer 12 and Bezeichnung "Abc" give "12 Abc".
                Return Nummer.ToString + Space(1) + Bezeichnung
            End Get
        End Property

    End Class
End Namespace
