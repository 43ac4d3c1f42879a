' Helpers that touch program settings and the data and pool directories. They read and default the
' print file format, find a file in a given folder or in the pool and then the data path, and add
' or remove a marker string in a numbered parameter. It also sends a Tab keystroke to the active
' window.
Imports galvolin.common.ramain

Module modRA_LIB

   ''' <summary>
   ''' If the ini key is missing, the default is written back to the file: DOCX with DOCX support,
   ''' else DOC. vbNonDefault is only ever set to True (for RTF, or DOC when DOCX is supported), so
   ''' the caller must start it as False.
   ''' </summary>
   Public Function GetDruckdateiformat(vsIniFile As String, ByRef vbNonDefault As Boolean, bWordDOCX As Boolean) As String
      Dim sRueck As String
      Dim sDefault As String

      'wenn Word bis und mit 2003, dann DOC als Standard
      If bWordDOCX Then sDefault = "DOCX" Else sDefault = "DOC"

      sRueck = RARuntime.Instance.RAGetProfile("Allgemein", "Druckdateiformat", String.Empty, vsIniFile).ToUpper

      If sRueck.Length = 0 Then
         Helper.SetIniEntryFromFile("Allgemein", "Druckdateiformat", sDefault, vsIniFile)
         sRueck = sDefault
      End If

      Select Case sRueck
         Case "RTF"
            vbNonDefault = True
         Case "DOC"
            If bWordDOCX Then vbNonDefault = True
         Case "DOCX"
            ' Without DOCX support DOCX becomes DOC, and any unknown value becomes the default.
            If Not bWordDOCX Then sRueck = "DOC"
         Case Else
            sRueck = sDefault
      End Select
      Return sRueck
   End Function

   ''' <summary>
   ''' Waits until the Tab key has been processed. The result is never assigned, so the function
   ''' returns False.
   ''' </summary>
   Friend Function API_SendKeysTab() As Boolean

      System.Windows.Forms.SendKeys.SendWait("{Tab}")

   End Function

   ''' <summary>
   ''' jetzt nur Ordnerübergabe (kein vsPoolpath)
   ''' </summary>
   Friend Function GetPoolOrDatFileName(ByVal sFile As String, ByVal sExt As String, ByVal vsPfadExkl As String) As String

      Dim RueckWert As String = String.Empty, sPath As String

      ' sExt gets a trailing backslash, so it serves as a subfolder between the base path and the
      ' file name.
      If Len(sExt) <> 0 Then sExt = RARuntime.Instance.RAAddBackSlash(sExt)

      ' With an explicit folder, only that folder is checked. Otherwise the pool is tried, and the
      ' data path only when Helper.DatenpoolAktiv. The result is empty if the file is not found.
      If Len(vsPfadExkl) <> 0 Then
         ' gegebenen Pfad testen (Userverzeichnis)
         sPath = RARuntime.Instance.RAAddBackSlash(vsPfadExkl) & sExt & sFile
         If RARuntime.Instance.RAFileExist(sPath) Then
            RueckWert = sPath
         End If
      Else
         '   Pool suchen
         '(Weil Userverzeichnis nicht vorhanden)
         sPath = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sPoolPath) & sExt & sFile

         If RARuntime.Instance.RAFileExist(sPath) Then
            RueckWert = sPath
         ElseIf Helper.DatenpoolAktiv Then
            sPath = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sDatPath) & sExt & sFile

            If RARuntime.Instance.RAFileExist(sPath) Then
               RueckWert = sPath
            End If
         End If
      End If

      Return RueckWert
   End Function

   ''' <summary>
   ''' Zeichen im Parameter anhängen oder entfernen, wenn nötig
   ''' </summary>
   Friend Sub AktualisiereParameterWennNoetig(vlNummer As Int32, vsZeichen As String, vbWert As Boolean, vbAnhaengen As Boolean)
      Dim sWert As String

      sWert = RARuntime.Instance.RADat(vlNummer)

      ' A False vbWert inverts vbAnhaengen, so the marker is appended when both flags are equal
      ' and removed when they differ. For example, vbWert False with vbAnhaengen True removes it.
      ' The value is written back only when it changes, and Replace removes every occurrence.
      If vbWert = False Then vbAnhaengen = Not vbAnhaengen
      If vbAnhaengen Then 'dranbasteln
         If Not sWert.Contains(vsZeichen) Then
            sWert = sWert & vsZeichen
            RARuntime.Instance.RAWriteDatDollar(vlNummer, sWert)
         End If
      Else
         If sWert.Contains(vsZeichen) Then
            sWert = Replace(sWert, vsZeichen, "")
            RARuntime.Instance.RAWriteDatDollar(vlNummer, sWert)
         End If
      End If
   End Sub

   Friend Sub AktualisiereParameterWennNoetig(vlNummer As Int32, vsZeichen As String, vlWert As Int32, vbAnhaengen As Boolean)
      ' Any nonzero number counts as True.
      AktualisiereParameterWennNoetig(vlNummer, vsZeichen, vlWert <> 0, vbAnhaengen)
   End Sub

End Module
