' Checks whether a host answers by running the system ping command with the configured count and
' timeout. The command's console output is kept in Message, and success is judged from that text.
Imports System.Text

Public Class Network

    Private mTimeOut As Integer = 250
    Private mAnzahlPings As Integer = 1
    Private mMessage As String = ""

    Property TimeOut As Integer
        Get
            Return mTimeOut
        End Get
        Set(ByVal value As Integer)
            mTimeOut = value
        End Set
    End Property

    Property AnzahlPings As Integer
        Get
            Return mAnzahlPings
        End Get
        Set(ByVal value As Integer)
            ' Values of zero or below are ignored, so at least one ping is always sent.
            If value > 0 Then mAnzahlPings = value
        End Set
    End Property

    ReadOnly Property Message As String
        Get
            Return mMessage
        End Get
    End Property


    Function Ping(ByVal host As String) As Boolean

        If String.IsNullOrEmpty(host) Then Return False
        ' Empty names and strings that are neither a host name nor an IP address are rejected
        ' before any process starts.
        If Uri.CheckHostName(host.Trim()) = UriHostNameType.Unknown Then Return False

        Dim proc As New Process()

        proc.StartInfo.FileName = "ping"
        ' With the defaults, host "srv" gives "srv -n 1 -w 250", where -w is the per-reply timeout
        ' in milliseconds.
        proc.StartInfo.Arguments = String.Format("{0} -n {2} -w {1}", host.Trim(), mTimeOut, mAnzahlPings)
        proc.StartInfo.UseShellExecute = False
        proc.StartInfo.RedirectStandardOutput = True
        proc.StartInfo.RedirectStandardError = True
        proc.StartInfo.RedirectStandardInput = True
        proc.StartInfo.CreateNoWindow = True
        proc.Start()
        proc.WaitForExit()

        Dim r As String

        Using reader = New IO.StreamReader(proc.StandardOutput.BaseStream, Text.Encoding.GetEncoding(850))
            r = reader.ReadToEnd()
        End Using

        mMessage = r

        r = r.ToLower
        ' Success means the lower-cased output contains "received = 1" or "empfangen = 1" as a
        ' substring.
        Return (Not r.IndexOf("empfangen = 1") = -1) OrElse (Not r.IndexOf("received = 1") = -1)

    End Function


End Class
