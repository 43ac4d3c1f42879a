' Launches the external document-management programs with command-line switches built from a file
' number and a record id. Most Show methods assemble a switch string and hand it to StartDMS,
' which starts 32eloakt.exe from the workstation's executable path, while ShowMiniEAkte and
' ShowEPostfach start 32eawin.exe. The launchers return True once the start call comes back, and
' only ShowMiniEAkte catches exceptions, shows them and returns False. ShowExport instead opens an
' in-process dialog over a default document data source and an XML content source.
Option Compare Binary
Option Explicit On
Option Strict On

Imports System.IO

Imports galvolin.bu.dms.Data
Imports galvolin.common
Imports galvolin.common.out
Imports galvolin.common.ramain

Namespace View
Public Class DMSForms
    ''' <summary>
    ''' Starten der SELVOLIO Aktenauswahl (DMS) mit Parameter
    ''' </summary>
    <Obsolete("Stattdessen 'ShowDMS(ByVal sAkte As String)' oder 'ShowDMS(ByVal sAkte As String, ByVal recordid As Integer)' verwenden")> _
    Public Shared Function ShowDMS(ByVal sAkte As String, ByVal sDatei As String) As Boolean
        ' Forwards to the one-argument overload.
        Return ShowDMS(sAkte)
    End Function

    Public Shared Function ShowDMS(ByVal sAkte As String) As Boolean
        ' Record id 0 fails the check below, so no /L switch is sent.
        Return ShowDMS(sAkte, 0)
    End Function
    Public Shared Function ShowDMS(ByVal sAkte As String, ByVal recordid As Integer) As Boolean
        Dim Parameter As String = String.Empty
        ' The id goes out negated after /L:, so recordid 42 gives " /L:-42". Zero or negative ids
        ' add nothing.
        If recordid > 0 Then
            Parameter = " /L:-" & recordid
        End If
        ' A null or empty file number drops /A:. With id 42 and file number "X", the string
        ' becomes " /L:-42 /A:X", keeping the leading space.
        If Not String.IsNullOrEmpty(sAkte) Then
            Parameter = Parameter & " /A:" & sAkte
        End If
        Return StartDMS(Parameter)
    End Function

    Public Shared Function ShowEAkte(ByVal sAkte As String, ByVal recordid As Integer) As Boolean
        ' /DMS:E always leads, so /L and /A follow it with spaces in the same form ShowDMS builds.
        Dim Parameter As String = "/DMS:E"
        If recordid > 0 Then
            Parameter = Parameter & " /L:-" & recordid
        End If
        If Not String.IsNullOrEmpty(sAkte) Then
            Parameter = Parameter & " /A:" & sAkte
        End If
        Return StartDMS(Parameter)
    End Function

    Public Shared Function ShowEAkte(ByVal sAkte As String) As Boolean
        Return ShowEAkte(sAkte, 0)
    End Function
    ''' <summary>
    ''' Starten der E-AKTE mit Parameter
    ''' </summary>
    <Obsolete("Stattdessen 'ShowEAkte(ByVal sAkte As String)' oder 'ShowEAkte(ByVal sAkte As String, ByVal recordid As Integer)' verwenden")> _
    Public Shared Function ShowEAkte(ByVal sAkte As String, ByVal sDatei As String) As Boolean
        Return ShowEAkte(sAkte)
    End Function

    Public Shared Function ShowMiniEAkte(ByVal sAkte As String, ByVal sDatei As String) As Boolean
        Try
            Dim sParam As String = "/ME"
            If Not String.IsNullOrEmpty(sAkte) Then
                ' This launcher uses the /Akte: switch after /ME rather than /A:.
                sParam &= String.Format(" /Akte:{0}", sAkte) ' Parameter
            End If
            ' Any failure resolving the path or starting the program lands in the Catch below.
            MyFile.StartExecutableInSpoonEnvironment(RARuntime.Instance.RAPlatz.sExePath.CombinePath("32eawin.exe"), sParam)

            Return True
        Catch ex As Exception
            Tools.ErrorMessage(ex, True)

            Return False
        End Try
    End Function
    ''' <summary>
    ''' Starten der Druckdateiverwaltung mit Parameter
    ''' </summary>
    Public Shared Function ShowDruckdateiverwaltung(ByVal sAkte As String, ByVal sDatei As String) As Boolean
        ' File number and file name are joined straight onto /K: with no separator between them.
        Dim Parameter As String = "/K:"
        If Not String.IsNullOrEmpty(sAkte) Then
            Parameter = Parameter & sAkte
        End If
        If Not String.IsNullOrEmpty(sDatei) Then
            Parameter = Parameter & sDatei
        End If


        Return StartDMS(Parameter)
    End Function

    ''' <summary>
    ''' Starten des DMS mit Parameter
    ''' </summary>
    Public Shared Function ShowDokumentenverwaltung(ByVal sAkte As String, ByVal sDatei As String) As Boolean
        ' Same layout as the print-file variant, but behind /D:.
        Dim Parameter As String = "/D:"
        If Not String.IsNullOrEmpty(sAkte) Then
            Parameter = Parameter & sAkte
        End If
        If Not String.IsNullOrEmpty(sDatei) Then
            Parameter = Parameter & sDatei
        End If

        Return StartDMS(Parameter)
    End Function

    Public Shared Function ShowBriefdateiverwaltung(ByVal sDatei As String) As Boolean
        ' Always sends the bare /BI: switch.
        Dim Parameter As String = "/BI:"
        Return StartDMS(Parameter)
    End Function

    ''' <summary>
    ''' ePostkorb in der Dokumentenverwaltung öffnen
    ''' Parameter: /P:
    ''' </summary>
    Public Shared Function ShowEPostkorb() As Boolean
        Return ShowEPostkorb(0)
    End Function

    ''' <summary>
    ''' ePostkorb in der Dokumentenverwaltung öffnen
    ''' Parameter: /P:
    ''' </summary>
    Public Shared Function ShowEPostkorb(recordid As Integer) As Boolean
        ' The id is added even when zero, so the parameterless overload sends "/L:-0 /P:".
        Return StartDMS("/L:-" & recordid & " /P:")
    End Function
    ''' <summary>
    ''' Starten des ePostfach
    ''' </summary>
    Public Shared Function ShowEPostfach() As Boolean
        ' Starts the program with an empty argument string and no error handling.
        Global.galvolin.common.out.General.FileSystem.StartExecutableInSpoonEnvironment(Path.Combine(RARuntime.Instance.RAPlatz.sExePath, "32eawin.exe"), "", False)
        Return True
    End Function

    ''' <summary>
    '''  Ausführung des DMS mit Parametern.
    '''  Parameter: /S: 'Suchstring - /A: 'Aktennummer
    ''' </summary>
    Private Shared Function StartDMS(ByVal sParameter As String) As Boolean
        ' Returns True whenever the start call returns. Exceptions reach the caller because
        ' nothing here catches them.
        Global.galvolin.common.out.General.FileSystem.StartExecutableInSpoonEnvironment(Path.Combine(RARuntime.Instance.RAPlatz.sExePath, "32eloakt.exe"), sParameter, False)
        Return True
    End Function

    ''' <summary>
    ''' Anzeigen des Export-Dialogs, um DMS-Dokumente als XML zu exportieren
    ''' </summary>
    Public Shared Function ShowExport() As DialogResult
        ' The nested Using blocks dispose the form, the content source and the data source in that
        ' order once the dialog closes, even though Return leaves from inside.
        Using doccontainer As DataSources.DMSDocumentDataSourceBase = DataSources.DMSDocumentDataSourceBase.CreateNewDefaultDataSource()
            Using contentsrc As New DataSources.DMSDocumentSource_XML()
                Using frmExp As New DMSImExport(doccontainer, contentsrc)
                    Return frmExp.ShowDialog()
                End Using
            End Using
        End Using
    End Function
End Class
End Namespace
