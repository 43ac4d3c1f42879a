' Exposes one Wiedervorlage list interface while delegating every call to either an SQL-backed or
' a file-backed implementation, chosen once in the constructor from the runtime's conversion
' state. cFilter and Fill pass straight through, and the inner object's three progress events are
' re-raised unchanged, so callers subscribe only to this wrapper.
Option Strict On
Option Explicit On

Imports galvolin.common.ramain
Imports galvolin.common.contracts
Imports System.Runtime.CompilerServices

''' <summary>
''' <para>category: R7DB</para>
''' <para>keywords: sql-db-tier</para>
''' </summary>
Public Class clsWiedervorlagenliste
  Implements iWiedervorlageliste

  Private WithEvents cWiedervorlageliste As iWiedervorlageliste
  Public Event Starteprogress(ByVal sMeldungstext As String, ByVal iMaxvalue As Integer) Implements iWiedervorlageliste.Starteprogress
  Public Event Progress(ByVal ivalue As Integer) Implements iWiedervorlageliste.Progress
  Public Event BeendeProgress() Implements iWiedervorlageliste.BeendeProgress
  Public Property cFilter() As clsFilter Implements iWiedervorlageliste.cFilter
    Get
      Return cWiedervorlageliste.cFilter
    End Get
    Set(ByVal value As clsFilter)
      cWiedervorlageliste.cFilter = value
    End Set
  End Property
  Public Sub New()
    ' When the runtime reports the Sql conversion state, the SQL implementation is used, otherwise
    ' the file implementation. The choice is fixed for the object's lifetime.
    If RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.Sql) Then
      cWiedervorlageliste = New clsWiedervorlagenlisteSQL
    Else
      cWiedervorlageliste = New clsWiedervorlagenlisteFile
    End If

  End Sub
  ''' <summary>
  ''' readAllPools is handed unchanged to whichever implementation is chosen.
  ''' </summary>
  Public Sub New(ByVal readAllPools As Boolean)

    If RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.Sql) Then
      cWiedervorlageliste = New clsWiedervorlagenlisteSQL(readAllPools)
    Else
      cWiedervorlageliste = New clsWiedervorlagenlisteFile(readAllPools)
    End If

  End Sub
  Public Function Fill() As List(Of clsWiedervorlagenlisteItem) Implements iWiedervorlageliste.Fill
    Return cWiedervorlageliste.Fill
  End Function
 
  ''' <summary>
  ''' WithEvents on the inner field wires these handlers, so events from either implementation reach
  ''' subscribers of this class.
  ''' </summary>
  Private Sub clsWiedervorlagenliste_Progress(ByVal ivalue As Integer) Handles cWiedervorlageliste.Progress
    RaiseEvent Progress(ivalue)
  End Sub
  Private Sub clsWiedervorlagenliste_StarteProgress(ByVal sMeldungstext As String, ByVal iMaxvalue As Integer) Handles cWiedervorlageliste.Starteprogress
    RaiseEvent Starteprogress(sMeldungstext, iMaxvalue)
  End Sub
  Private Sub clsWiedervorlagenliste_BeendeProgress() Handles cWiedervorlageliste.BeendeProgress
    RaiseEvent BeendeProgress()
  End Sub

End Class
