''' <summary>
''' Extends clsWiedervorlagen with a settable file-number string, a list position that defaults to
''' -1, a deletion flag and a GUID. The class is marked serializable, as is its list type
''' colWiedervorlagenEx.
''' </summary>
<Serializable()> Public Class clsWiedervorlagenEx

    Inherits clsWiedervorlagen
    Private m_sAktenNummer As String = String.Empty

    ''' <summary>
    ''' Gets or Sets the sAktenNummer
    ''' </summary>
    ''' <remarks></remarks>
    Public Property sAktenNummer() As String
        Get
            Return Me.m_sAktenNummer
        End Get
        Set(ByVal value As String)
            Me.m_sAktenNummer = value
        End Set
    End Property

    Public Property Index As Integer = -1

    Public Property Deleted As Boolean = False


    Public Property GUID As Guid = Nothing

End Class
