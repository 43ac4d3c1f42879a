Option Strict On

Namespace Foko
''' <summary>
''' Verbraucherkredit Informationen
''' </summary>
Public Class Verbraucherkreditinfo
    Implements ICloneable

#Region "Eigenschaften"

    Friend Property Id As Integer

    ''' <summary>
    ''' Vertragsdatum des Verbraucherkredits
    ''' </summary>
    ''' <value>Datum</value>
    ''' <returns>Vertragsdatum</returns>
    Public Property Vertragsdatum As DateTime

    ''' <summary>
    ''' Verbraucherkredit Zinssatz
    ''' </summary>
    ''' <value>Zinssatz in Prozent (z.B. 5 für 5%)</value>
    ''' <returns>Zinssatz in Prozent (z.B. 5 für 5%)</returns>
    Public Property Zinssatz As Decimal?
#End Region

#Region "ctor"
    Public Sub New()
        Me.Id = 0
        ' Assigning Nothing to a DateTime gives its default value, not a null, so a contract date
        ' is always present.
        Me.Vertragsdatum = Nothing
        Me.Zinssatz = Nothing
    End Sub
#End Region

#Region "Public methods"
    Public Sub Assign(ByVal source As Verbraucherkreditinfo)
        Me.Id = source.Id
        Me.Vertragsdatum = source.Vertragsdatum
        Me.Zinssatz = source.Zinssatz
    End Sub

    ''' <summary>
    ''' Instanziert ein neues Objekt vom Typ Verbraucherkreditinfo und weist es mit der Assign-Methode den Werten von <c>me</c> zu.
    ''' </summary>
    ''' <returns></returns>
    Public Function Clone() As Object Implements ICloneable.Clone
        Dim d As Verbraucherkreditinfo = New Verbraucherkreditinfo
        ' Every field is copied, including the internal Id.
        d.Assign(Me)
        Return d
    End Function

    ''' <summary>
    ''' Two Nothing arguments count as equal and a single Nothing as unequal. Id is not compared, so
    ''' entries that differ only by Id are equal.
    ''' </summary>
    Friend Shared Function AreEqual(ByVal verbraucherkreditinfo1 As Verbraucherkreditinfo, ByVal verbraucherkreditinfo2 As Verbraucherkreditinfo) As Boolean
        If (verbraucherkreditinfo1 Is Nothing AndAlso verbraucherkreditinfo2 Is Nothing) Then
            Return True
        End If
        If (verbraucherkreditinfo1 Is Nothing OrElse verbraucherkreditinfo2 Is Nothing) Then
            Return False
        End If

        ' Nullable.Equals treats two missing rates as equal and a missing rate as different from
        ' any set rate.
        Return (verbraucherkreditinfo1.Vertragsdatum = verbraucherkreditinfo2.Vertragsdatum _
                AndAlso Nullable.Equals(verbraucherkreditinfo1.Zinssatz, verbraucherkreditinfo2.Zinssatz))
    End Function
#End Region


End Class 'Verbraucherkreditinfo

End Namespace
