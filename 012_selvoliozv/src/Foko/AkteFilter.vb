Option Strict On

Imports selvolio.zv.Akten

Namespace Foko
''' <summary>
''' Selects case files either by the range AkteVon to AkteBis or by the explicit list Akten, as
''' chosen by Filterart.
''' </summary>
Public Class AkteFilter
	Implements ICloneable

#Region "Public types"
	Public Enum FilterartType
        Bereich
        Liste
        ''' <summary>One case number (the one in the header), as a list of one.</summary>
        Eindeutig = Liste
        ImKopf = Liste
	End Enum
#End Region

#Region "Private fields"
	Private ReadOnly _akten As IList(Of ZvAktennummer) = New List(Of ZvAktennummer)
#End Region

#Region "Public properties"
    Public Property Filterart As FilterartType

    Public Property AkteVon As ZvAktennummer

    Public Property AkteBis As ZvAktennummer

    Public ReadOnly Property Akten As IList(Of ZvAktennummer)
        Get
            Return _akten
        End Get
    End Property
#End Region

#Region "Contructors"
    ''' <summary>
    ''' Filterart starts as Bereich, the first enum value. With init False both bounds stay Nothing,
    ''' which lets Clone take them from Assign alone. With init True they come from the selection
    ''' range of AktenUtils.
    ''' </summary>
    Public Sub New(ByVal init As Boolean)
        AkteVon = Nothing
        AkteBis = Nothing
        If init Then InitAktenbereich()
    End Sub
#End Region

#Region "Private methods"
    Private Sub InitAktenbereich()
        Dim vonAkte, bisAkte As String
        vonAkte = String.Empty : bisAkte = String.Empty
        AktenUtils.GetSelektionsbereichFürAkten(vonAkte, bisAkte, True)
        AkteVon = ZvAktennummer.GetFromAktennummer(vonAkte)
        AkteBis = ZvAktennummer.GetFromAktennummer(bisAkte)
    End Sub
#End Region

#Region "override ToString()"
    ''' <summary>
    ''' A range with a missing bound is reported as invalid here, although CheckBereich accepts a
    ''' missing bound.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim Sb As New System.Text.StringBuilder

        Select Case Filterart
            Case FilterartType.Bereich
                If AkteVon Is Nothing OrElse AkteBis Is Nothing Then
                    Sb.Append("Ungültiger Aktenfilter")
                Else
                    Sb.AppendFormat("Akten von {0} bis {1}", AkteVon, AkteBis)
                End If
            Case FilterartType.Liste
                Sb.Append("Akten in [")
                Dim first As Boolean = True
                For Each akte In Akten
                    If first Then
                        Sb.Append(akte.ToString)
                    Else
                        Sb.AppendFormat(",{0}", akte)
                    End If
                    first = False
                Next
                Sb.Append("]")
        End Select

        Return Sb.ToString
    End Function
#End Region

#Region "Public methods"
	Public Sub Assign(ByVal source As AkteFilter)
        Filterart = source.Filterart
        If source.AkteVon Is Nothing Then
            AkteVon = Nothing
        Else
            If AkteVon Is Nothing Then
                AkteVon = DirectCast(source.AkteVon.Clone, ZvAktennummer)
            Else
                AkteVon = source.AkteVon
            End If
        End If

        If source.AkteBis Is Nothing Then
            AkteBis = Nothing
        Else
            If AkteBis Is Nothing Then
                AkteBis = DirectCast(source.AkteBis.Clone, ZvAktennummer)
            Else
                AkteBis = source.AkteBis
            End If
        End If

        ' The list is replaced, not merged, whatever Filterart the source has.
        _akten.Clear()
        For Each akte In source.Akten
            _akten.Add(DirectCast(akte.Clone, ZvAktennummer))
        Next
	End Sub

    Public Function Clone() As Object Implements ICloneable.Clone
        Dim c As New AkteFilter(False)
        c.Assign(Me)
        Return c
    End Function

	''' <summary>
	''' In Bereich mode both AkteVon and AkteBis must be set. In Liste mode an empty list matches no
	''' year, whereas CheckListe lets every file pass on an empty list. An unknown Filterart gives
	''' False here, not an exception.
	''' </summary>
	Public Function Check(ByVal jahr As Integer) As Boolean
		Select Case Filterart
			Case FilterartType.Bereich
                ' jahr is compared with GetFullYear of Jahrgang, not with Jahrgang itself.
                Return Core.DateUtils.GetFullYear(AkteVon.Jahrgang) <= jahr AndAlso Core.DateUtils.GetFullYear(AkteBis.Jahrgang) >= jahr

			Case FilterartType.Liste
                Return Akten.Where(Function(a) Core.DateUtils.GetFullYear(a.Jahrgang) = jahr).Any
			Case Else
				Return False
		End Select
	End Function

	''' <summary>
	''' Prüft, ob eine bestimmte ZV-Akte dem Kriterium des Filters entspricht.
	''' </summary>
	''' <param name="zvAkte">Die ZV-Akte</param>
	''' <returns><para>TRUE, wenn die Akte dem Filter entspricht</para>
	''' <para>FALSE, wenn die Akte dem Filter <b><u>nicht</u></b> entspricht</para></returns>
	Public Function Check(ByVal zvAkte As ZvAktennummer) As Boolean
		Return CheckInternal(zvAkte)
	End Function

	''' <summary>
	''' Prüft, ob eine bestimmte Akte dem Kriterium des Filters entspricht.
	''' </summary>
	''' <param name="akte">Die Akte</param>
	''' <returns><para>TRUE, wenn die Akte dem Filter entspricht</para>
	''' <para>FALSE, wenn die Akte dem Filter <b><u>nicht</u></b> entspricht</para></returns>
	Public Function Check(ByVal akte As galvolin.stm.clsAkte) As Boolean
        Dim unterAkte As Integer
        If Not Integer.TryParse(akte.sUnterakte, unterAkte) Then
            unterAkte = 0
        End If
		' The file number is matched through its Aktenindex. In Liste mode it therefore uses the
		' index overload of CheckListe, not ZvAktennummer equality.
		Dim aktenindex As Integer = ZvAktennummer.GetFromAktennummer(akte.sAktennummer).AsAktenindex
		Return CheckInternal(aktenindex)
	End Function

#End Region

#Region "Private methods"

	''' <summary>
	''' PRÜFT, OB EIN BESTIMMTER AKTENINDEX DEM KRITERIUM DES FILTERS ENTSPICHT
	''' </summary>
	''' <param name="aktenindex">AKTENINDEX</param>
	''' <returns>TRUE WENN AKTENINDEX DEM FILTER ENTPSICHT, FALSE WENN NICHT</returns>
	Private Function CheckListe(ByVal aktenindex As Integer) As Boolean
		' An empty list means no restriction, so every file passes.
		If _akten.Count > 0 Then
			Return _akten.Any(Function(x) x.AsAktenindex = aktenindex)
		Else
			Return True
		End If
	End Function

	''' <summary>
	''' Matching uses the = operator of ZvAktennummer, so equality follows that type's definition.
	''' </summary>
	Private Function CheckListe(ByVal zvAkte As ZvAktennummer) As Boolean
		If _akten.Count > 0 Then
			Return _akten.Any(Function(x) x = zvAkte)
		Else
			Return True
		End If
	End Function

	''' <summary>
	''' PRÜFT, OB EIN BESTIMMTER AKTENINDEX DEM KRITERIUM DES FILTERS ENTSPICHT
	''' </summary>
	''' <param name="aktenindex">AKTENINDEX</param>
	''' <returns>TRUE WENN AKTENINDEX DEM FILTER ENTPSICHT, FALSE WENN NICHT</returns>
	Private Function CheckBereich(ByVal aktenindex As Integer) As Boolean
		' With neither bound set, every index passes. With only AkteVon set, indexes from AkteVon
		' upward pass.
		If (AkteVon IsNot Nothing AndAlso AkteBis IsNot Nothing) Then
			If Not math.Utils.Between(aktenindex, AkteVon.AsAktenindex, AkteBis.AsAktenindex) Then
				Return False
			End If
		ElseIf AkteVon IsNot Nothing Then
			If Not (aktenindex >= AkteVon.AsAktenindex) Then
				Return False
			End If
		ElseIf AkteBis IsNot Nothing Then
			If aktenindex < AkteBis.AsAktenindex Then
				Return False
			End If
		End If
		Return True
	End Function

	''' <summary>
	''' PRÜFT, OB EIN BESTIMMTER AKTENINDEX DEM KRITERIUM DES FILTERS ENTSPICHT
	''' </summary>
	''' <param name="aktenindex">AKTENINDEX</param>
	''' <returns>TRUE WENN AKTENINDEX DEM FILTER ENTPSICHT, FALSE WENN NICHT</returns>
	Private Function CheckInternal(ByVal aktenindex As Integer) As Boolean
		' An unknown Filterart is an error here, while Check(jahr) returns False for it.
		Select Case Filterart
			Case FilterartType.Bereich
				Return CheckBereich(aktenindex)
			Case FilterartType.Liste
				Return CheckListe(aktenindex)
			Case Else
				Throw New InvalidOperationException
		End Select
	End Function

	Private Function CheckInternal(ByVal zvAkte As ZvAktennummer) As Boolean
		Select Case Filterart
			Case FilterartType.Bereich
				Return CheckBereich(zvAkte.AsAktenindex)
			Case FilterartType.Liste
				Return CheckListe(zvAkte)
			Case Else
				Throw New InvalidOperationException
		End Select
	End Function
#End Region

End Class
End Namespace
