Option Strict On
Option Explicit On
Option Infer Off

Namespace Foko
    ''' <summary>Repräsentiert die Daten einer Mietinfo.</summary>
    ''' <remarks></remarks>
    Public Class Mietinfo
        Implements ICloneable

#Region "Member und Properties"
        Friend Property Id As Integer

        ''' <summary>
        ''' Die PLZ des Mieterwohnsitzes (VCS)
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Plz As String

        ''' <summary>
        ''' Der Ort des Mieterwohnsitzes (VCS)
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Ort As String

        ''' <summary>
        ''' Das Auslandskennzeichen
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Auslandskennzeichen As String

        ''' <summary>
        ''' Die Straße des Mieterwohnsitzes (VCS)
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Strasse As String
#End Region

#Region "Konstruktor"
        Public Sub New()
            Me.Id = 0
            Me.Plz = String.Empty
            Me.Ort = String.Empty
            Me.Auslandskennzeichen = String.Empty
            Me.Strasse = String.Empty
        End Sub
#End Region

#Region "Methoden"
        ''' <summary>
        ''' Copies every field including Id. source must not be Nothing.
        ''' </summary>
        Public Sub Assign(ByVal source As Mietinfo)
            Me.Id = source.Id
            Me.Plz = source.Plz
            Me.Ort = source.Ort
            Me.Auslandskennzeichen = source.Auslandskennzeichen
            Me.Strasse = source.Strasse
        End Sub

        ''' <summary>
        ''' Klont die Eigenschaft
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function Clone() As Object Implements System.ICloneable.Clone
            ' The clone keeps the Id, so it refers to the same stored record.
            Dim result As New Mietinfo
            result.Assign(Me)

            Return result
        End Function

        ''' <summary>
        ''' Two Nothing instances are equal. Id is ignored, so records with the same address compare
        ''' equal. With VB string "=", Nothing and an empty string count as equal.
        ''' </summary>
        Friend Shared Function AreEqual(ByVal mietinfo1 As Mietinfo, ByVal mietinfo2 As Mietinfo) As Boolean
            If mietinfo1 Is Nothing AndAlso mietinfo2 Is Nothing Then
                Return True
            ElseIf mietinfo1 Is Nothing OrElse mietinfo2 Is Nothing Then
                Return False
            Else
                Return (mietinfo1.Plz = mietinfo2.Plz) AndAlso (mietinfo1.Ort = mietinfo2.Ort) AndAlso (mietinfo1.Auslandskennzeichen = mietinfo2.Auslandskennzeichen) AndAlso (mietinfo1.Strasse = mietinfo2.Strasse)
            End If
        End Function
#End Region
    End Class
End Namespace
