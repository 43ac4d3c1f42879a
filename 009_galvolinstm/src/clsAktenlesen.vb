''' <summary>
''' Reads the case files of the pool one by one and reports each through Found: all files
''' (laid-off ones with bMitAbgelegtenAkten, only those with bNurAbgelegteAkten), limited to the
''' number range sVonAktennummer..sBisAktennummer and the Referat range of the filter. A handler
''' that sets IsReading to False ends the run.
''' </summary>
Public Class clsAktenlesen
    Implements IAktenlesen

    Private ReadOnly _poolPath As String

    Public Event Progress(iPercent As Integer, iAbsolute As Integer, sText As String) Implements IAktenlesen.Progress
    Public Event Found(sAktenNr As String, ByRef CAkte As clsAkte, ByRef bMatch As Boolean) Implements IAktenlesen.Found

    Public Property Filter As clsFilter = New clsFilter() Implements IAktenlesen.Filter
    Public Property IsReading As Boolean Implements IAktenlesen.IsReading

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Reads the files of another pool than the workstation's.
    ''' </summary>
    Public Sub New(poolPath As String)
        _poolPath = poolPath
    End Sub

    ''' <summary>
    ''' Returns the number of files reported.
    ''' </summary>
    Public Function Fill() As Integer Implements IAktenlesen.Fill
        Dim status = If(Filter.bNurAbgelegteAkten, AdrInAkte.eAktenstatus.eAbgelegteAkten,
                        If(Filter.bMitAbgelegtenAkten, AdrInAkte.eAktenstatus.eAlleAkten, AdrInAkte.eAktenstatus.eLaufendeAkten))
        Dim akten As List(Of adrAkte)
        Using adrInAkte As New AdrInAkte
            adrInAkte.Get_Akten(status, True)
            akten = If(adrInAkte.colAkten, New List(Of adrAkte))
        End Using
        Dim von As New clsAktennummer(Filter.sVonAktennummer, True, False)
        Dim bis As New clsAktennummer(Filter.sBisAktennummer, True, False)
        Dim routinen As New clsAktenroutinen
        Dim count = 0
        IsReading = True
        For i = 0 To akten.Count - 1
            If Not IsReading Then Exit For
            Dim nummer As New clsAktennummer(akten(i).Akte, True, False)
            If Not String.IsNullOrEmpty(Filter.sVonAktennummer) AndAlso nummer.CompareTo(von) < 0 Then Continue For
            If Not String.IsNullOrEmpty(Filter.sBisAktennummer) AndAlso nummer.CompareTo(bis) > 0 Then Continue For
            Dim referat = CInt(Val(akten(i).Referat))
            If Filter.lVonReferat > 0 AndAlso referat < Filter.lVonReferat Then Continue For
            If Filter.lBisReferat > 0 AndAlso referat > Filter.lBisReferat Then Continue For
            Dim akte = routinen.getakte_net(akten(i).Akte, Filter.lLeseArt, False)
            If akte Is Nothing Then Continue For
            Dim match = True
            RaiseEvent Found(akten(i).Akte, akte, match)
            If match Then count += 1
            RaiseEvent Progress(CInt(100 * (i + 1) / akten.Count), i + 1, akten(i).Akte)
        Next
        IsReading = False
        Return count
    End Function
End Class
