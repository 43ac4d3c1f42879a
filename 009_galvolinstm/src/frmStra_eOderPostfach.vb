' Lets the user choose whether an address is used with its street or its postbox. The caller sets
' Adreßübergabe before the form loads, Load builds both option texts from it, and OK or Cancel
' store the choice before disposing the form; the caller then reads AuswahlRückgabe: 0 street, 1
' postbox, -1 cancelled.
Imports galvolin.ui
Imports galvolin.common
Imports galvolin.common.ramain

Public Class frmStraßeOderPostfach

    Private Const mcsASCII_044 As String = ","

    Private mlAuswahl As Integer
    Private mclsAdr As Adresse

    Dim FensterAktiv As Boolean

    Public WriteOnly Property Adreßübergabe() As Adresse
        Set(ByVal value As Adresse)

            mclsAdr = value
        End Set
    End Property

    Public ReadOnly Property AuswahlRückgabe() As Long
        Get
            AuswahlRückgabe = mlAuswahl
        End Get
    End Property

    Private Sub frmStraßeOderPostfach_Activated(sender As Object, e As System.EventArgs) Handles Me.Activated
        Try

            Me.XpRadioButton2.Focus()

            ' Each activation resets the default to postbox, matching the focused second option.
            mlAuswahl = 1

            If FensterAktiv Then Exit Sub
            FensterAktiv = True

        Catch ex As Exception

        End Try
    End Sub

    Private Sub frmStraßeOderPostfach_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load

        ' Load dereferences mclsAdr, so Adreßübergabe must be set before the form is shown.
        Label3.Text = mclsAdr.Code
        ' Ampersands are doubled so the label displays them rather than treating them as mnemonic
        ' markers.
        Label4.Text = Replace(mclsAdr.Vor_Nachname, "&", "&&")

        XpRadioButton1.Text = mclsAdr.Stra & ", " & mclsAdr.Ort

        ' Chr(0) is appended so Asc never sees an empty string; the postbox prefix is written only
        ' when the upper-cased number does not start with character code 71.
        If Asc(UCase(mclsAdr.Postfach_Nr) & Chr(0)) <> 71 Then
            XpRadioButton2.Text = Trim("Postfach " & mclsAdr.Postfach_Nr) & ", "
        End If

        If Len(mclsAdr.Alkz) > 0 Then
            XpRadioButton2.Text = XpRadioButton2.Text & mclsAdr.Alkz & "-"
        End If

        XpRadioButton2.Text = XpRadioButton2.Text & mclsAdr.Postfach_PLZ & " " & mclsAdr.Postfach_Ort

        If InStr(RARuntime.Instance.RADat(283), "V5.09") > 0 Then
            If InStr(XpRadioButton2.Text, "Postfach") = 1 Then
                Select Case mclsAdr.Alkz
                    Case "F"
                        ' Mid from position 9 drops the eight letters of "Postfach", so "Postfach
                        ' 12, F-75001 Paris" becomes "case postale 12, F-75001 Paris".
                        XpRadioButton2.Text = "case postale" & Mid(XpRadioButton2.Text, 9)
                    Case "GB"
                        XpRadioButton2.Text = "post-office box" & Mid(XpRadioButton2.Text, 9)
                    Case "I"
                        XpRadioButton2.Text = "casella postale" & Mid(XpRadioButton2.Text, 9)
                    Case "NL"
                        XpRadioButton2.Text = "Postbus" & Mid(XpRadioButton2.Text, 9)
                End Select
            End If
        End If

    End Sub

    Private Sub XpsAbschluss1_ButtonAbbruchClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles XpsAbschluss1.ButtonAbbruchClick
        mlAuswahl = -1

        Me.Dispose()

    End Sub

    Private Sub XpsAbschluss1_ButtonOKClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles XpsAbschluss1.ButtonOKClick
        If XpRadioButton1.Checked = True Then
            mlAuswahl = 0

        Else
            mlAuswahl = 1

        End If
        Me.Dispose()

    End Sub

End Class
