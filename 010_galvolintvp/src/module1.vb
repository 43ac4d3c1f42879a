' Contains a message-box helper for a missing EGVP import directory, a plain property holder
' (Aktensachbearbeiter) and an abstract base for sendable messages. frmMeldung inherits MenuItem
' but only shows a message box. Its Pfad setter reduces an assigned path to a directory.
' ShowDialog appends that directory to fixed instructions and links a help file.
' Aktensachbearbeiter and BaseMessage only store values, and BaseMessage leaves checking and
' sending to its subclasses.
Imports galvolin.common.ramain
Imports System.IO

Public Class frmMeldung
    Inherits MenuItem
    Private msPfad As String
    ''' <summary>
    ''' The text ends with "Pfad ein: " so that ShowDialog can append msPfad directly. If Pfad was
    ''' never set, &amp; treats the Nothing string as empty and only the instructions appear.
    ''' </summary>
    Private msText As String = "Das Importverzeichnis wurde im EGVP Client noch nicht angelegt. Gehen Sie bitte wie folgt vor:" _
                                & vbCrLf & vbCrLf _
                                & "Starten Sie den EGVP Client und öffnen Sie das Postfach der Rechtsanwältin / des Rechtsanwaltes." _
                                & vbCrLf & vbCrLf _
                                & "Wählen Sie den Menüpunkt 'Optionen / Importeinstellungen...'." _
                                & vbCrLf & vbCrLf _
                                & "Tragen Sie bitte im folgenden Dialog diesen Pfad ein: "

    Public Overloads Sub ShowDialog()
        ' This overload adds a Help button that opens hd-nii.chm under the configured help path at
        ' topic SO_EHR_EGVP.htm. CType(0, MessageBoxOptions) selects no extra options.
        MessageBox.Show(msText & msPfad, "EGVP Export", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1, CType(0, MessageBoxOptions), RARuntime.Instance.RAPlatz.sHelpPath & "\hd-nii.chm", "SO_EHR_EGVP.htm")
    End Sub

    Public WriteOnly Property Pfad() As String
        Set(ByVal Value As String)
            ' A trailing backslash is first stripped by one GetDirectoryName call, and the second
            ' call then takes the parent. So "C:\EGVP\Import\" and "C:\EGVP\Import" both store
            ' "C:\EGVP", while "C:\EGVP\Import\a.xml" stores "C:\EGVP\Import". Trim only affects
            ' this test, not the value passed on.
            If Value.Trim.EndsWith("\") Then
                Value = Path.GetDirectoryName(Value)
            End If
            msPfad = Path.GetDirectoryName(Value)
        End Set
    End Property
End Class

''' <summary>
''' This is a plain property holder with no validation. BenutzerNummer starts at 0, and the Decimal
''' ZHStundensatz defaults to 0 until it is set.
''' </summary>
Public Class Aktensachbearbeiter
    Private mSachbearbeiterKuerzel As String
    Private bBeschreibung As String
    Private mNormalerSachbearbeiter As String
    Private mWiedervorlagenSachbearbeiter As String
    Private mKalenderSachbearbeiter As String
    Private mZHStundensatz As Decimal
    Private mBenutzerNummer As Integer = 0

    Property ZHStundensatz() As Decimal
        Get
            Return mZHStundensatz
        End Get
        Set(ByVal Value As Decimal)
            mZHStundensatz = Value
        End Set
    End Property

    Property BenutzerNummer() As Integer
        Get
            Return mBenutzerNummer
        End Get
        Set(ByVal Value As Integer)
            mBenutzerNummer = Value
        End Set
    End Property

    Property Beschreibung() As String
        Get
            Return bBeschreibung
        End Get
        Set(ByVal Value As String)
            bBeschreibung = Value
        End Set
    End Property


    Property SachbearbeiterKürzel() As String
        Get
            Return mSachbearbeiterKuerzel
        End Get
        Set(ByVal Value As String)
            mSachbearbeiterKuerzel = Value
        End Set
    End Property

    Property NormalerSachbearbeiter() As String
        Get
            Return mNormalerSachbearbeiter
        End Get
        Set(ByVal Value As String)
            mNormalerSachbearbeiter = Value
        End Set
    End Property

    Property WiedervorlagenSachbearbeiter() As String
        Get
            Return mWiedervorlagenSachbearbeiter
        End Get
        Set(ByVal Value As String)
            mWiedervorlagenSachbearbeiter = Value
        End Set
    End Property

    Property KalenderSachbearbeiter() As String
        Get
            Return mKalenderSachbearbeiter
        End Get
        Set(ByVal Value As String)
            mKalenderSachbearbeiter = Value
        End Set
    End Property
End Class

''' <summary>
''' Subclasses report through CanSend whether sending is possible and must implement both Send
''' overloads, each returning a Boolean. The four text and path properties are shared state that
''' subclasses can read and that callers fill beforehand.
''' </summary>
Public MustInherit Class BaseMessage

    Private mMessage As String
    Private mSourcePath As String
    Private mDestinationPath As String
    Private mFileName As String

    Public MustOverride Function CanSend() As Boolean

    Public MustOverride Function Send() As Boolean

    ''' <summary>
    ''' This overload takes an integer elrevId, and each subclass decides how the number is used.
    ''' </summary>
    Public MustOverride Function Send(ByVal elrevId As Integer) As Boolean


    Public Property Message() As String
        Get
            Return mMessage
        End Get
        Set(ByVal Value As String)
            mMessage = Value
        End Set
    End Property

    Public Property SourcePath() As String
        Get
            Return mSourcePath
        End Get
        Set(ByVal Value As String)
            mSourcePath = Value
        End Set
    End Property

    Public Property DestinationPath() As String
        Get
            Return mDestinationPath
        End Get
        Set(ByVal Value As String)
            mDestinationPath = Value
        End Set
    End Property

    Public Property FileName() As String
        Get
            Return mFileName
        End Get
        Set(ByVal Value As String)
            mFileName = Value
        End Set
    End Property


End Class
