''' <summary>
''' Class that loads ALTA through its DLL interface and not as command line EXE
''' </summary>
Public Class AltADLL : Implements IDisposable
    Private Wrapper As clsAdressfensterWrapper

    Public Sub New()
        Wrapper = New clsAdressfensterWrapper()
    End Sub
    Public Sub StartAktenfenster(Akte As String)
        Dim sOldAktennummer As String = galvolin.common.ramain.RARuntime.Instance.RALetzte_Aktennummer_holen
        If Not String.IsNullOrEmpty(Akte) AndAlso Akte <> String.Empty Then galvolin.common.ramain.RARuntime.Instance.RALetzte_Aktennummer_schreiben(Akte)
        Dim sProgrammName As String = galvolin.common.ramain.RARuntime.Instance.RAAddBackSlash(galvolin.common.ramain.RARuntime.Instance.RAPlatz.sExePath) & "32areg.exe"
        ' The user number and the switch are separated by the ESC character, Chr(27); user 5
        ' gives "5" + ESC + "/M:A17".
        Dim sCommandLine As String = galvolin.common.ramain.RARuntime.Instance.RABenutzer.lNummer.ToString() & Chr(27) & "/M:A17"
        Dim MyProcess As System.Diagnostics.Process
        MyProcess = System.Diagnostics.Process.Start(sProgrammName, sCommandLine)
        If Not MyProcess Is Nothing Then
            ' Blocks the calling thread until the external program exits, so a calling form
            ' stays unresponsive meanwhile.
            MyProcess.WaitForExit()
        Else
            Throw New System.Exception("Prozess konnte nicht gestartet werden!")
        End If
        ' Puts back the case number read before the start, replacing the one written for this
        ' window.
        galvolin.common.ramain.RARuntime.Instance.RALetzte_Aktennummer_schreiben(sOldAktennummer)
    End Sub
    Public Sub StartAdressfenster(Optional Adressnummer As Integer = -1)
        '/// Neuer Code nutzt COM interface

        Dim sAdressNr As String
        ' Zero and negative numbers, including the default -1, pass an empty address number.
        If Adressnummer <= 0 Then
            sAdressNr = String.Empty
        Else
            sAdressNr = Adressnummer.ToString()
        End If

        Wrapper.Start(1, False, String.Empty, String.Empty, sAdressNr, String.Empty)

    End Sub

#Region "IDisposable Support"
    Private disposedValue As Boolean ' So ermitteln Sie überflüssige Aufrufe

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                Wrapper.Dispose()
                Wrapper = Nothing
            End If
        End If
        ' Set after the first call, so repeated Dispose calls never dispose the wrapper twice.
        Me.disposedValue = True
    End Sub

    ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Ändern Sie diesen Code nicht. Fügen Sie oben in Dispose(disposing As Boolean) Bereinigungscode ein.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class

Friend Class clsAdressfensterWrapper : Inherits COMReflection
    Public Sub New()
        MyBase.New("AltaDLL", "ALTAStartClass")
    End Sub
    Public Sub Start(Modal As Integer, VorschaltBox As Boolean, CommandLine As String, Übergabe As String, ByRef AdressNr As String, Übergabe3 As String)
        Me.ExecuteMethod("start", New Object() {Modal, VorschaltBox, CommandLine, Übergabe, AdressNr, Übergabe3})
    End Sub

End Class
