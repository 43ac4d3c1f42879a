' Loads the list of resubmission reasons. colwvgruende fills itself when constructed: first with
' up to 100 texts from the maskTextWV mask data, numbered from 1. When reading is enabled and the
' pool file pr\WVGrund has a timestamp different from the stored one, it then adds the non-blank
' 40-character records of that file, numbered from 100. clsWVGrund is the plain number/text pair
' each entry holds.
Option Explicit On

Imports galvolin.ui
Imports galvolin.common.contracts
Imports galvolin.common.ramain

Public Class clsWVGrund
    Private mlWVNummer As Integer
    Private msWVGrundText As String

    Public Property lWVNummer() As Integer
        Get
            Return mlWVNummer
        End Get
        Set(ByVal value As Integer)
            mlWVNummer = value
        End Set
    End Property

    Public Property sWVGrundText() As String
        Get
            Return msWVGrundText
        End Get
        Set(ByVal value As String)
            msWVGrundText = value
        End Set
    End Property
End Class

Public Class colwvgruende : Inherits List(Of clsWVGrund)
    Private mbGelesen As Boolean
    Private mdtFileDateTime2 As DateTime
    Private mdZeitIntervall As Double

    Sub New()
        WVGrundLesen()
    End Sub

    ''' <summary>
    ''' Returns True when at least one entry was added, but the constructor ignores the value. Any
    ''' exception is shown in a message box with Err number, description and Erl rather than thrown.
    ''' </summary>
    Private Function WVGrundLesen() As Boolean
        Try
            WVGrundLesen = False
            ' The pool path must be known before the file name is built, so the workstation
            ' settings are read first while it is still Nothing.
            If RAPLATZ.sPoolPath Is Nothing Then
                RARuntime.Instance.RAReadPlatz_Benutzerini()
            End If
            Dim sDatei As String = IO.Path.Combine(RAPLATZ.sPoolPath, "pr\WVGrund")
            Dim sDateninhalt As String
            Dim sZeile As String
            Dim lCounter As Integer
            Dim clsWVG As clsWVGrund
            Dim dtFileDateTime As DateTime


            If RARuntime.Instance.RAFileExist(sDatei) Then

                dtFileDateTime = FileDateTime(sDatei)
            Else
                ' Without the file both timestamps get the same value, so the comparison below is
                ' False and no file records are read.
                dtFileDateTime = DateTime.FromOADate(0)
                mdtFileDateTime2 = DateTime.FromOADate(0)
            End If
            Dim dlg As New RAclsMaskData()
            dlg.Maske = XPMasken.maskTextWV
            Dim iCount = dlg.ListCount
            For iCounter As Integer = 1 To iCount
                clsWVG = New clsWVGrund
                clsWVG.lWVNummer = iCounter
                clsWVG.sWVGrundText = dlg.List(iCounter - 1)
                Me.Add(clsWVG)
                ' The check follows the Add, so the loop stops once entry 100 has been added.
                If iCounter > 99 Then Exit For
            Next
            dlg = Nothing
            'Schreiben der Daten, falls Orginalwerte gelesen werden wollten
            If dtFileDateTime <> mdtFileDateTime2 And mbWVGrundEinlesen = True Then
                If mbWVGrundEinlesen = True Then
                    mdtFileDateTime2 = FileDateTime(sDatei)
                    sDateninhalt = System.IO.File.ReadAllText(sDatei, System.Text.Encoding.GetEncoding(850))
                    Dim lBeginn As Integer = 1
                    ' The file is a run of fixed 40-character records. For example, 120 characters
                    ' give records 1 to 3, stored as numbers 100 to 102; a blank record is skipped
                    ' but still uses up its number.
                    For lCounter = 1 To sDateninhalt.Length / 40
                        sZeile = Mid(sDateninhalt, lBeginn, 40)
                        lBeginn += 40
                        If sZeile.Trim.Length > 0 Then
                            clsWVG = New clsWVGrund
                            clsWVG.lWVNummer = lCounter + 99
                            clsWVG.sWVGrundText = sZeile.Trim
                            Me.Add(clsWVG)
                        End If
                    Next
                End If
            End If
            If Me.Count > 0 Then WVGrundLesen = True
        Catch ex As Exception
            MsgBox("Fehler: " & Err.Number & vbNewLine & Err.Description & vbNewLine & "Zeile: " & Erl(), MsgBoxStyle.Critical, "Funktion:WVGrundLesen")
        End Try
    End Function
    Public Function DatenEinlesen() As Boolean

    End Function

    Private mbWVGrundEinlesen As Boolean = True

    Public Property bWVGrundEinlesen() As Boolean
        Get
            Return mbWVGrundEinlesen
        End Get
        Set(ByVal value As Boolean)
            mbWVGrundEinlesen = value
        End Set
    End Property
End Class
