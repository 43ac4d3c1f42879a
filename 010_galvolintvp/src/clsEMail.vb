' Shared e-mail helpers. One prepares a temporary work folder and empties it, one reads an
' activation value for a COM add-in from the user and then the machine registry, and one deletes
' the files named in a "|"-separated list, each name only once.
Imports galvolin.common
Imports galvolin.common.ramain
Imports galvolin.common.xptrace
Imports System.IO
Imports galvolin.common.contracts
Imports galvolin.common.xpfiles
Imports QSTAT			'#21666
Imports talrevik.Legacy.beq	   'Globale Variablen	#19548
Imports MyVB6.ramain
Imports galvolin.common.xplegacy.ramailLegacy

Public Class clsEmail

    ''' <summary>
    ''' Value bundle of addresses, subject, attachment path and name, and display switches, passed
    ''' as one unit.
    ''' </summary>
    Public Structure EMailDaten
        Dim sAdressen As String
        Dim sBetreff As String
        Dim bOutlookActive As Boolean
        Dim sAnhaengePath As String
        Dim sAnhaengeName As String
        Dim bMailNichtZeigen As Boolean
    End Structure


    <Obsolete("Funktion nicht konvertiert")>
    Public Function HTMLembedImages() As Boolean
        MsgBox("HTMLembedImages nicht konvertiert")
    End Function

#Region "VB6-Funktionen kopiert aus clstvtab.cls"

    ''' <summary>
    ''' Returns the WordEPOST or WordEGVP folder under the system temp path. Unless vbNichtLeeren is
    ''' set, it creates the folder and deletes at most 50 files found in it per call. On Error
    ''' Resume Next lets individual failures pass silently.
    ''' </summary>
    Public Shared Function GibTempUnterverzEGVP( _
        Optional ByVal vbEPOST As Boolean = False, Optional ByVal vbNichtLeeren As Boolean = False) _
    As String
        On Error Resume Next
        Dim i As Integer  '#19548
        Dim vsWork As String
        Dim vsFile As String
        Dim viCntWork As Integer

        vsWork = galvolin.common.ramain.RARuntime.Instance.RAAddBackSlash(Path.GetTempPath()) & IIf(vbEPOST, "WordEPOST", "WordEGVP").ToString

        If Not vbNichtLeeren Then
            i = galvolin.common.ramain.RARuntime.Instance.RACreatePath(vsWork)
            ' RACreatePath reports success as 0. Any other code is only written to the trace when
            ' exception tracing is on, and the path is returned as built.
            If i = 0 Then
                vsWork = galvolin.common.ramain.RARuntime.Instance.RAAddBackSlash(vsWork)
                vsFile = Dir(vsWork, FileAttribute.Normal)

                Do While Len(vsFile) > 0 And viCntWork < 50
                    viCntWork = viCntWork + 1
                    If RARuntime.Instance.RAFileExist(vsWork & vsFile) Then
                        clsPDF.LoescheDatei(vsWork & vsFile, "")
                    End If
                    vsFile = Dir()
                Loop
            Else
                Dim oTrace As New XPTrace("clsEmail", XPtraceAssemblyDebug.Textverarbeitung)
                If oTrace.RADebugFlag(XPtraceSysDebug.FLAG_EXCEPTION) Then
                    oTrace.Monitor("EGVP", "GibTempUnterverz", "Fehler: " & i.ToString)
                End If
            End If       '#19548
        Else
            vsWork = RARuntime.Instance.RAAddBackSlash(vsWork)
        End If

        Return vsWork
    End Function

    ''' <summary>
    ''' A nonzero code from the user query falls back to the machine query. The result is True only
    ''' when the last query returned 0 and the value is positive, so a missing entry gives False.
    ''' </summary>
    Public Shared Function UseOutlookObject() As Boolean

        On Error Resume Next
        Dim i As Integer
        Dim iWert As Integer

        Dim oReg2 As New galvolin.common.ramain.RAclsRegistry
        With oReg2
            .Company = "SELVOLIO"
            .ProductName = "SELVOLIO"
            i = .QueryUserInformationLong("COMAddIns\32ol2000", "Active", iWert)
            If i Then
                i = .QueryMachineInformationLong("COMAddIns\32ol2000", "Active", iWert)
            End If
        End With
        oReg2 = Nothing
        UseOutlookObject = (i = 0) And (iWert > 0)
    End Function
#End Region

	'themenbez. dauerhafte Postfachbearbeitung	#21666
    Public Shared Sub KillRAMAILfiles(ByVal vsFilesToKill As String)

        Try
            'löscht doppelte verweise auf dateinamen
            'über die Property vsFilesToKill #behebung 16623
            Dim asFilesToKill() As String = Split(vsFilesToKill, "|")
            Dim l As Integer = UBound(asFilesToKill)
            Dim k As Integer      'Laufvariable		   '16623
            ' Runs from the last element down to index 2, comparing each name case-insensitively
            ' with all earlier ones and marking a repeat with "#". In "x|a.tmp|A.TMP", index 2
            ' matches index 1 and is marked, so the file is deleted once.
            Do While l >= 2       'Wiederholung bis l=1			   '16623
                If Not Microsoft.VisualBasic.Left(asFilesToKill(l), 1) = "#" Then				   '16623
                    For k = l - 1 To 0 Step -1					 	 '16623
                        If UCase(asFilesToKill(l)) = UCase(asFilesToKill(k)) Then							  '16623
                            asFilesToKill(l) = "#"		'mark to erase			  			   '16623
                            Exit For          'Suche abbrechen, da Dopplung gefunden	   '16623
                        End If						  '16623
                    Next k						  '16623
                End If				  '16623
                l = l - 1		'Zähler decrement	  '16623
            Loop		  '16623

            Dim m As Integer
            ' Deletion starts at index 1, so element 0 is only compared against and never deleted.
            ' Entries starting with "#" and names of missing files are skipped, and any exception
            ' ends the loop silently.
            For m = 1 To UBound(asFilesToKill)
                If Not Microsoft.VisualBasic.Left(asFilesToKill(m), 1) = "#" Then				   '16623
                    If File.Exists(asFilesToKill(m)) Then
                        Kill(asFilesToKill(m))
                    End If
                End If							  '16623
            Next m
        Catch
            'Fehler selber ignorieren
        End Try
    End Sub

End Class
