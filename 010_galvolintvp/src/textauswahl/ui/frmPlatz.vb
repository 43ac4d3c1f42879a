' Lets the user insert mask variables into a rich-text control (crtlRTFext) and keeps the variable
' list in step with the "&&*maske:" line above the cursor. TesteWdmMaske reads the mask names from
' that line into WdmKurz, then has LoadWdmVars reload the WdmVariables1 list when the names
' changed or the list was hidden. LiesMaskenVariablen adds each mask to the list. OnMaskChanged
' records the chosen mask in SelectedMask. OnInsertVar reads SelectedMask and WdmKurz to add a
' missing mask line before writing "<VarName>" and re-running TesteWdmMaske.
Imports galvolin.bu.wdm
Imports galvolin.bu.wdm.ui
Imports galvolin.common.ramain
Imports galvolin.common.xptrace
Imports galvolin.common.contracts
Imports galvolin.tvp.kurzbrief


Namespace textauswahl.ui
Friend Class frmPlatz

    ''' <summary>
    ''' Editor being worked on; the constructor sets it to the passed control or a new one, so it is
    ''' never Nothing afterwards.
    ''' </summary>
    Protected ctrlRTFExt As galvolin.tvp.ui.crtlRTFext

    ''' <summary>
    ''' Created on the first LoadWdmVars call and reused for every later load.
    ''' </summary>
    Private WDM As WDMClass
    ''' <summary>
    ''' Chooses the start identifier "Writer" instead of "32word" for the info key combination.
    ''' </summary>
    Dim bRAOWriter As Boolean = False
#Region "Trace"
    Private oXPTrace As XPtrace
    Private sAufrufer As String = String.Empty
#End Region 'Trace

#Region "Events"

    Private Sub XpsAbschluss1_ButtonOKClick(sender As Object, e As EventArgs) Handles XpsAbschluss1.ButtonOKClick

        DialogResult = DialogResult.OK
        Me.Close()

    End Sub

    Private Sub XpsAbschluss1_ButtonAbbruchClick(sender As Object, e As EventArgs) Handles XpsAbschluss1.ButtonAbbruchClick

        DialogResult = DialogResult.Cancel
        Me.Close()

    End Sub

    Private Sub XpToolBar1_ButtonHilfeClick(sender As Object, e As EventArgs) Handles XpToolBar1.ButtonHilfeClick
        SendKeys.Send("{F1}")
    End Sub

    Private Sub XpToolBar1_ButtonInfoClick(sender As Object, e As EventArgs) Handles XpToolBar1.ButtonInfoClick
        ' The key combination is only sent once the main menu has been started.
        If HauptmenueGestartet() = True Then
            Dim oKeys As New RAclsRAKeys
            Dim sStart As String

            If bRAOWriter = True Then
                sStart = "Writer"
            Else
                sStart = "32word"
            End If
            oKeys.RA_Keys(False, New Windows.Forms.KeyEventArgs(Keys.Alt Or Keys.Control Or Keys.F1), sStart)
        End If 'Wenn Hauptmenü gestartet is

    End Sub

#End Region 'Events

#Region "Methoden"
    ''' <summary>
    ''' Returns 1 when a mask line precedes the cursor and yields a name, otherwise 0, leaving the
    ''' names in WdmKurz.
    ''' </summary>
    Friend Function TesteWdmMaske() As Integer

        Dim sKurz As String
        Dim lPos As Integer
        Dim lMaskStart As Integer
        Dim lMaskMax As Integer
        Dim lSelStart As Integer
        Dim i As Integer

        'Eine gültige Maske im WdmKurzfeld suchen
        sKurz = ctrlRTFExt.WdmKurz
        lSelStart = ctrlRTFExt.RTFControl.SelectionStart

        'Die Maske vor dem Cursor suchen
        lPos = ctrlRTFExt.InString("&&*maske:", 0, 0, True)
        lMaskStart = 0
        While lPos > 0
            If lPos <= lSelStart + 1 Then
                lMaskStart = lPos
                lPos = ctrlRTFExt.InString("&&*maske:", lPos + 5, 0, True)   'Maskenposition für den nächsten Durchgang suchen
            Else
                lPos = 0
            End If
        End While

        ' Steht die maske vor der Cursorposition?

        lPos = 0
        If lMaskStart > 0 Then
            ' Skips the 9 characters of "&&*maske:" and reads up to 80 characters of the names
            ' that follow.
            ctrlRTFExt.WdmKurz = ctrlRTFExt.GetTextVonBis(lMaskStart - 1 + 9, 80)
            lMaskMax = InStr(ctrlRTFExt.WdmKurz, Chr(10))
            If lMaskMax > 0 Then
                ' Cuts at the first line feed, which is kept and then trimmed by the loop below.
                ctrlRTFExt.WdmKurz = Strings.Left(ctrlRTFExt.WdmKurz, lMaskMax)
            End If

            lMaskMax = Len(ctrlRTFExt.WdmKurz)

            lPos = lMaskMax
            ' Drops trailing characters below "0" or from ":" to "@", e.g. "Brief1" plus line
            ' feed: the line feed (10) is dropped and "1" (49) ends the loop, giving "Brief1".
            Do While lPos >= 1  ' Vom Satzende an nach vorne suchen bis ein chr(10),13 oder ein chr(9) gefunden wird.
                i = Asc(Mid(ctrlRTFExt.WdmKurz, lPos, 1))
                If Not (i < 48 Or (i > 57 And i < 65)) Then
                    ctrlRTFExt.WdmKurz = Strings.Left(ctrlRTFExt.WdmKurz, lPos)
                    Exit Do
                End If
                lPos = lPos - 1
            Loop

        End If


        ' lPos reaches 0 only when no mask was found or every character was trimmed, so the name
        ' is cleared.
        If lPos = 0 Then
            ctrlRTFExt.WdmKurz = ""
        End If
        lPos = 0

        ' Reloading only on a changed name or hidden list avoids rebuilding the list on every
        ' call.
        If sKurz <> ctrlRTFExt.WdmKurz Or Not WdmVariables1.Visible Then
            WdmVariables1.Visible = True
            LoadWdmVars(ctrlRTFExt.WdmKurz)
        End If

        If lPos = 1 Then
            FokusSetzen(ctrlRTFExt.RTFControl)
        End If

        If ctrlRTFExt.WdmKurz = "" Then
            TesteWdmMaske = 0
        Else
            TesteWdmMaske = 1
        End If

    End Function

    ''' <summary>
    ''' Returns a message only when no listed mask exists, otherwise Nothing; a blank argument shows
    ''' every mask.
    ''' </summary>
    Friend Function LoadWdmVars(ByRef sWDMMaske As String) As String

        Dim sMessage As String = Nothing
        Dim sBookMarks As String = Nothing
        Dim sMaskenName As String = Nothing
        Dim sMasks() As String

        Me.Cursor = Cursors.WaitCursor

        With WdmVariables1
            .Visible = True
            ' Shared WDM is built and bound to the list control only once.
            If WDM Is Nothing Then
                WDM = New WDMClass
                WDM.RefreshMaskenList(True)
            End If

            If .WDM Is Nothing Then
                .WDM = WDM
                .Initialize()
            End If
            ' Old masks are cleared before the new ones are added.
            .ClearMasken()
            If Len(Trim(sWDMMaske)) = 0 Then
                LiesMaskenVariablen(.WDM, Nothing, sBookMarks)
                .ShowMasken(.WDM.Masken.Item(sBookMarks))
            Else
                Dim lCount As Integer
                Dim bFound As Boolean = False
                Dim bNotFound As Boolean = False

                If .WDM.PoolList Is Nothing Then
                    .WDM.RefreshMaskenList(True)
                End If

                ' Comma-separated names are trimmed and looked up one by one; sBookMarks ends up
                ' holding the first mask that was found and gets displayed.
                sMasks = Split(sWDMMaske, ",")

                For lCount = LBound(sMasks) To UBound(sMasks)
                    sMaskenName = Trim(sMasks(lCount))
                    If LiesMaskenVariablen(.WDM, sMaskenName, sBookMarks) Then
                        bFound = True
                        If Len(sBookMarks) = 0 Then
                            sBookMarks = sMaskenName
                        End If
                    Else
                        bNotFound = True
                    End If
                Next lCount
                If bNotFound And Not bFound Then
                    ' The message is returned but not shown here; the list is then shown without a
                    ' mask.
                    sMessage = Replace("Die angegebene Maske ist nicht vorhanden.\nEs können keine maskenrelevante Daten angezeigt werden.", "\n", Chr(13) + Chr(10))

                    .ShowMasken(Nothing)
                ElseIf bNotFound And bFound Then
                    .ShowMasken(.WDM.Masken.Item(sBookMarks))
                ElseIf bFound And Not bNotFound Then
                    .ShowMasken(.WDM.Masken.Item(sBookMarks))
                End If
            End If
        End With
        Me.Cursor = Cursors.Default

        Return (sMessage)

    End Function
    ''' <summary>
    ''' Adds the named mask to the list and reports whether it existed, recording its name in
    ''' sFirstMask if that is still empty.
    ''' </summary>
    Private Function LiesMaskenVariablen(WDM As WDMClass, sMaskenName As String, ByRef sFirstMask As String) As Boolean
        Dim WDMMask As WDMMaskenClass

        ' A leading "{" means the value is looked up as a GUID instead of by name.
        If Strings.Left(sMaskenName, 1) = "{" Then
            WDMMask = WDM.Masken.MaskeByGUID(sMaskenName)
        Else
            ' "??" or an empty name adds all masks and leaves with the function's default result.
            If sMaskenName = "??" Or Len(sMaskenName) = 0 Then
                sFirstMask = Nothing
                For Each WDMMask In WDM.Masken.Values
                    WdmVariables1.Add(WDMMask)
                    If Len(sFirstMask) = 0 Then sFirstMask = WDMMask.Name
                Next WDMMask
                Exit Function
            Else
                ' Names are looked up upper-cased.
                WDM.Masken.TryGetValue(UCase(sMaskenName), WDMMask)
            End If
        End If
        If WDMMask IsNot Nothing Then
            WdmVariables1.Add(WDMMask)
            If Len(sFirstMask) = 0 Then sFirstMask = WDMMask.Name
            WDMMask = Nothing
            Return True
        Else
            Return False
        End If

    End Function

#End Region 'Methoden


    Public Sub New(oRTFExtended As galvolin.tvp.ui.crtlRTFext, bLibre As Boolean, Optional sAufrufInstanz As String = Nothing)
        InitializeComponent()

        If sAufrufInstanz IsNot Nothing Then
            sAufrufer = sAufrufInstanz
        End If
        ' Tracing is set up first, so the constructor call itself can be logged when the trace
        ' flag is on.
        oXPTrace = New XPtrace(Me.Name, XPtraceAssemblyDebug.AssemblyGUI)

        If oXPTrace.RADebugFlag(XPtraceSysDebug.Trace) Then
            oXPTrace.Monitor("New", sAufrufer)
        End If

        If oRTFExtended Is Nothing Then
            ctrlRTFExt = New galvolin.tvp.ui.crtlRTFext
        Else
            ctrlRTFExt = oRTFExtended
        End If
        bRAOWriter = bLibre

        TopMost = True
    End Sub

    Private Sub WdmVariables1_OnInsertVar(sender As Object, e As WDMVariables.WDMVariablesEventArgs) Handles WdmVariables1.OnInsertVar

        Dim iPos As Integer
        Dim sMaskArr() As String
        Dim iC As Integer
        Dim bFound As Boolean

        ' Checks whether the chosen mask is already named on the current mask line.
        sMaskArr = Split(ctrlRTFExt.WdmKurz, ",")
        For iC = LBound(sMaskArr) To UBound(sMaskArr)
            If ctrlRTFExt.SelectedMask = sMaskArr(iC) Then
                bFound = True
            End If
        Next

        If Not bFound Then
            ' A missing mask line is inserted before the selection; the selection length is saved
            ' and restored so the variable below still replaces the selected text.
            iPos = ctrlRTFExt.RTFControl.SelectionLength
            ctrlRTFExt.RTFControl.SelectionLength = 0
            ctrlRTFExt.RTFControl.SelectedText = vbLf & "&&*Maske:" & ctrlRTFExt.SelectedMask & vbLf
            ctrlRTFExt.RTFControl.SelectionLength = iPos
        End If

        ctrlRTFExt.RTFControl.SelectedText = "<" & e.VarName & ">"
        ' Re-running the mask test makes the list follow the newly inserted mask line.
        TesteWdmMaske()
        FokusSetzen(ctrlRTFExt.RTFControl)

    End Sub

    Private Sub WdmVariables1_OnMaskChanged(sender As Object, e As WDMVariables.WDMVariablesEventArgs) Handles WdmVariables1.OnMaskChanged

        ' An ID of -1 means no mask is selected.
        If e.MaskeID = -1 Then
            ctrlRTFExt.SelectedMask = Nothing
        Else
            ctrlRTFExt.SelectedMask = WdmVariables1.WDM.Masken.MaskeByID(e.MaskeID).Name
        End If

    End Sub
End Class
End Namespace
