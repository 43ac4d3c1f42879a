' Loads numbered info texts when the object is built and again whenever
' AktenDLL_AlternativerDatenPool is set. Numbers 1 to 100 and 160 upward come from textinfo.txt;
' numbers 101 to 158 come from a textl file. The default property looks up a number, falls back to
' fixed texts for some numbers, and otherwise adds a placeholder entry. Loading appends without
' clearing, and lookups return the first entry with non-empty text for a number.
' ReadLastChangedDate reports when the textl.msk in use was last written.
Imports System.IO

''' <summary>
''' Collection mit den Klasse (clsInfotext) zu Informationstexten
''' </summary>        
Public Class colinfotexte
    Inherits List(Of clsinfotext)

    Private Const M_CSTEXTINFO As String = "standard\textinfo.txt"
    Private Const M_CSTEXTL As String = "mas\textl.msk"

    ''' <summary>
    ''' Empty or Nothing means RAPLATZ.sPoolPath is used; see GetPathName.
    ''' </summary>
    Private msAlternativerPool As String
    ''' <summary>
    ''' teilt mit welche Datendatei verwendet wird 
    ''' </summary>        
    Public Property AktenDLL_AlternativerDatenPool() As String
        Get
            AktenDLL_AlternativerDatenPool = msAlternativerPool
        End Get
        Set(ByVal Pool As String)
            ' Storing a pool reloads both files at once, and the new entries are added after those
            ' already loaded.
            msAlternativerPool = Pool
            Call InfoTexteLesen()
        End Set
    End Property

    Public Default ReadOnly Property HoleInfoText(ByVal lInfoNummer As Integer) As clsinfotext
        Get
            ' Entries with empty text count as missing, so the fixed texts and placeholders apply
            ' to them too.
            If Me.ToList.Exists(Function(f) f.lInfoTextNr = lInfoNummer AndAlso Len(f.sInfoText) > 0) Then
                Return Me.ToList.FirstOrDefault(Function(f) f.lInfoTextNr = lInfoNummer AndAlso Len(f.sInfoText) > 0)
            Else
                Dim sFalscherText As String = String.Empty
                Select Case lInfoNummer
                    Case 54
                        sFalscherText = "Wiedervorlage gelöscht"
                    Case 56
                        sFalscherText = "Mahnlauf rückgängig"
                    Case 57
                        sFalscherText = "1. Mahnung"
                    Case 58
                        sFalscherText = "2. Mahnung"
                    Case 59
                        sFalscherText = "3. Mahnung"
                    Case 75
                        sFalscherText = "Aktenkonto löschen"
                    Case 76
                        sFalscherText = "Telefonnotiz"
                    Case 77
                        sFalscherText = "Akte abgelegt"
                    Case 78
                        sFalscherText = "Akte reaktiviert"
                    Case 79
                        sFalscherText = "Antrag Festsetzung Kindesunterhalt"
                    Case 93
                        sFalscherText = "Zustellung (EDA)"
                    Case 94
                        sFalscherText = "Nichtzustellung (EDA)"
                    Case 95
                        sFalscherText = "Widerspruch (EDA)"
                    Case 96
                        sFalscherText = "Antrag auf Neuzustellung (EDA)"
                    Case 97
                        sFalscherText = "Abgabe an Prozessgericht (EDA)"
                    Case 98
                        sFalscherText = "Rücknahme/Erledigterklärung für MB (EDA)"
                    Case 100, 159
                        sFalscherText = "Kurzbrief"
                    Case 160
                        sFalscherText = "Online-Recherche Anschriftenvorprüfung"
                    Case 161
                        sFalscherText = "Online-Recherche Umzugsdatenbank"
                    Case 162
                        sFalscherText = "Online-Recherche EMA"
                    Case 163
                        sFalscherText = "Online-Recherche CEG"
                End Select

                ' Fixed texts are returned as new objects and are not added to the list, so each
                ' call builds a fresh one.
                If sFalscherText.Length > 0 Then
                    Dim oInfoText As New clsinfotext
                    oInfoText.lInfoTextNr = lInfoNummer
                    oInfoText.sInfoText = sFalscherText
                    Return oInfoText
                Else
                    ' Ja Neuer InfoTextEintrag
                    Dim oNeuinfoText As New clsinfotext
                    oNeuinfoText.lInfoTextNr = lInfoNummer
                    ' Placeholders are added so later calls find them. Numbers 101 to 158 get
                    ' "KB"; others get their value with at least two digits, so 7 gives "07" and
                    ' 200 gives "200".
                    If lInfoNummer > 100 And lInfoNummer < 159 Then
                        oNeuinfoText.sInfoText = "KB"
                    Else
                        oNeuinfoText.sInfoText = lInfoNummer.ToString("00")
                    End If

                    Me.Add(oNeuinfoText)
                    Return oNeuinfoText
                End If
            End If

        End Get
    End Property

    Private Sub InfoTexteLesen()

        Dim sPfad As String
        Dim sTrennzeichen As String
        Dim sInfoTextE() As String
        Dim iStart As Integer

        Dim bWandlungNoetig As Boolean
        bWandlungNoetig = False

        sPfad = GetPathName()
        sPfad = Path.Combine(sPfad, M_CSTEXTINFO)

        ' A non-zero result from RAFileExist is taken to mean the file exists; the pool path is
        ' tried before the data path.
        If galvolin.common.ramain.RARuntime.Instance.RAFileExist(sPfad) <> 0 Then
            bWandlungNoetig = True
        Else
            sPfad = Path.Combine(RAPLATZ.sDatPath, M_CSTEXTINFO)
            If galvolin.common.ramain.RARuntime.Instance.RAFileExist(sPfad) <> 0 Then
                bWandlungNoetig = True
            End If
        End If

        If bWandlungNoetig = True Then

            Dim iNr As Integer
            Dim iCount As Integer

            Dim sDateiInhalt = FileIO.FileSystem.ReadAllText(sPfad, System.Text.Encoding.Default)

            Dim oInfoText As clsinfotext

            ' Numbers follow line positions. iNr rises for every line, blank ones included, so
            ' text on the fourth line gets number 4 even when earlier lines are empty.
            iNr = 1
            sTrennzeichen = vbCrLf

            sInfoTextE = Split(sDateiInhalt, sTrennzeichen)

            For iCount = 0 To UBound(sInfoTextE)

                sInfoTextE(iCount) = LTrim(RTrim(sInfoTextE(iCount)))

                If Len(sInfoTextE(iCount)) > 0 Then
                    ' Numbers 101 to 159 are not taken from this file; 101 to 158 are filled from
                    ' the textl file.
                    If iNr < 101 Or iNr > 159 Then
                        galvolin.common.ramain.RARuntime.Instance.RASplitABC(sInfoTextE(iCount), "", "  ")
                        oInfoText = New clsinfotext
                        oInfoText.lInfoTextNr = iNr
                        oInfoText.sInfoText = galvolin.common.ramain.RARuntime.Instance.RAToAnsi(sInfoTextE(iCount))

                        Me.Add(oInfoText)
                        oInfoText = Nothing
                    End If
                End If

                iNr = iNr + 1

            Next

        End If

        bWandlungNoetig = False

        sPfad = Path.Combine(GetPathName, M_CSTEXTL)

        ' textl.msk in the pool is tab-separated and its first line is skipped. Otherwise
        ' standard\textl.txt under the data path is read from its first line with "=" as the
        ' separator.
        If galvolin.common.ramain.RARuntime.Instance.RAFileExist(sPfad) <> 0 Then
            sTrennzeichen = vbTab
            iStart = 1
            bWandlungNoetig = True
        Else
            sPfad = Path.Combine(RAPLATZ.sDatPath, IO.Path.Combine("standard", "textl.txt"))

            If galvolin.common.ramain.RARuntime.Instance.RAFileExist(sPfad) <> 0 Then
                bWandlungNoetig = True
            End If
            sTrennzeichen = "="
            iStart = 0
        End If

        If bWandlungNoetig = True Then
            Dim iNr As Integer
            Dim iCount As Integer

            Dim sDateiInhalt = FileIO.FileSystem.ReadAllText(sPfad, System.Text.Encoding.Default)

            Dim oInfoText As clsinfotext
            ' Numbering starts at 101 on line iStart and counts every line. The loop ends once iNr
            ' reaches 159, so at most 58 texts, numbered 101 to 158, are taken.
            iNr = 101
            sInfoTextE = Split(sDateiInhalt, vbCrLf)

            For iCount = iStart To UBound(sInfoTextE)

                sInfoTextE(iCount) = Trim(sInfoTextE(iCount))

                galvolin.common.ramain.RARuntime.Instance.RASplitABC(sInfoTextE(iCount), "", sTrennzeichen)

                sInfoTextE(iCount) = Trim(sInfoTextE(iCount))

                If Len(sInfoTextE(iCount)) > 0 Then
                    oInfoText = New clsinfotext
                    oInfoText.lInfoTextNr = iNr
                    oInfoText.sInfoText = sInfoTextE(iCount)
                    Me.Add(oInfoText)
                    oInfoText = Nothing
                End If

                iNr = iNr + 1

                If iNr = 159 Then
                    Exit For
                End If
            Next

        End If

    End Sub

    ''' <summary>
    ''' Pool aus dem die Aktenarten gelesen werden
    ''' </summary>        
    Private Function GetPathName() As String

        ' The pool choice here is shared by loading and by ReadLastChangedDate.
        If Len(msAlternativerPool) > 0 Then
            GetPathName = msAlternativerPool
        Else
            GetPathName = RAPLATZ.sPoolPath
        End If

    End Function

    Friend Function ReadLastChangedDate() As DateTimeOffset
        ' Check if explicit changes defined
        Dim sPfad As String = GetPathName()

        ' The comparison ignores case and trailing backslashes; a Nothing pool path never matches.
        Dim bPathsAreIdentical As Boolean = String.Equals(galvolin.common.ramain.RARuntime.Instance.RAPlatz.sDatPath.TrimEnd("\"c), sPfad?.TrimEnd("\"c), StringComparison.OrdinalIgnoreCase)

        ' Possibility to try textl in Datapool first
        Dim sFullfilePath As String = IO.Path.Combine(sPfad, M_CSTEXTL)
        Dim bFileExists As Boolean = File.Exists(sFullfilePath)
        ' The data path is checked only when it differs from the pool, since otherwise it would be
        ' the same file. Unlike loading, only mas\textl.msk is looked for there, not
        ' standard\textl.txt.
        If Not bFileExists AndAlso Not bPathsAreIdentical Then

            ' wenn nicht, pruefen ob Standarddefinitionen im Ordner zuständig vorhanden sind
            sFullfilePath = IO.Path.Combine(RAPLATZ.sDatPath, M_CSTEXTL)

            bFileExists = File.Exists(sFullfilePath)
        End If

        If bFileExists Then
            Dim oFileInfo As New FileInfo(sFullfilePath)

            ' LastWriteTime is local time, so the result carries the local offset; with no file,
            ' DateTimeOffset.MinValue is returned.
            Return New DateTimeOffset(oFileInfo.LastWriteTime)
        End If

        Return DateTimeOffset.MinValue
    End Function

    Public Sub New()

        ' Loads immediately with RAPLATZ.sPoolPath, because no alternative pool has been set yet.
        Call InfoTexteLesen()
    End Sub

End Class
