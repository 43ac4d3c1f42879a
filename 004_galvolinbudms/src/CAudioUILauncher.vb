Imports System.IO

''' <summary>
''' Starts the sound recorder of Selvolio.Central.Audio.dll, which the DMS loads from its own folder by
''' reflection (it is no reference of this project). Without the DLL no recording is made.
''' </summary>
Friend NotInheritable Class CAudioUILauncher
    Private Const AudioDll As String = "Selvolio.Central.Audio.dll"
    Private Const AudioClass As String = "Selvolio.Central.Audio.AudioUI"

    ''' <summary>The plain recorder dialog: records at most maxSeconds into sWavFile; True when a recording was saved.</summary>
    Public Shared Function simpleAudioRecorderDlg(sWavFile As String, sCaption As String, maxSeconds As Integer) As Boolean
        Return Run("simpleAudioRecorderDlg", sWavFile, sCaption, maxSeconds)
    End Function

    ''' <summary>The SClip recorder: records at most maxSeconds into sWavFile; True when a recording was saved.</summary>
    Public Shared Function SClipAudioRecord(sWavFile As String, maxSeconds As Integer, sCaption As String) As Boolean
        Return Run("SClipAudioRecord", sWavFile, maxSeconds, sCaption)
    End Function

    Private Shared Function Run(method As String, ParamArray args() As Object) As Boolean
        Dim dll = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, AudioDll)
        If Not File.Exists(dll) Then
            galvolin.bu.Tools.ShowInfoMessage(AudioDll & " ist nicht installiert.", "Sprachaufnahme")
            Return False
        End If
        Return CBool(NetReflection.ExecuteStaticMethod(dll, AudioClass, method, args))
    End Function
End Class

''' <summary>Dialogs of other modules that the DMS opens for a case file.</summary>
Friend NotInheritable Class CExternalDialog
    ''' <summary>Opens the deadline and resubmission dialog of the case file.</summary>
    Public Shared Function callWiedervorlageWnd(sAktennummer As String) As Boolean
        Dim sFrist As String = String.Empty, sWV As String = String.Empty
        Return ExternCalls.dlgDatumFristenWiedervorlagen(New Aktennummer(sAktennummer), sFrist, sWV)
    End Function
End Class
