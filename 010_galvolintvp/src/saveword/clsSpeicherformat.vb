' Tracks which format a document is stored in within the E-Akte: PDF only, document, or document
' plus PDF, each archived or linked. It turns that state into an icon and tooltip for the save
' dialog. The constructor fixes the starting point from the Sammelmahnungs flag, the ELOstattEAkte
' setting or the default E-Akte document type. SpeicherOptionenChanged recomputes the format when
' the archive and link choices change, and stores those choices for ImageClicked, which cycles
' through formats on each click. Both methods map their result through the same tooltip and image
' functions.
Namespace saveword
Public Class clsSpeicherformat
    'Die möglichen Zustände (Pfeilankreuz) sind: nur PDF (schreibgeschützt),
    'DOC + PDF im E-Akte verlinkt, DOC+PDF im E-Akte archiviert bzw. 
    'kopiert, sowie nur DOC verlinkt, DOC archiviert bzw. kopiert.

    Public Enum SFormate
        undefined = 0
        pdf = 1
        text = 2
        doc = 3
        docpdfarch = 4
        doclink = 5
        docpdflink = 6
        none = 7
    End Enum

    ''' <summary>
    ''' When True, both public methods always return the PDF image and the stored format stays pdf.
    ''' </summary>
    Private mbSammelmahnungsModus As Boolean
    ''' <summary>
    ''' mbGrafik and mbText decide whether a PDF, a document or both make up the default format.
    ''' </summary>
    Private mbGrafik As Boolean
    Private mbText As Boolean
    Private mbGEohneAktenretent As Boolean
    ''' <summary>
    ''' Set by ImageClicked when leaving docpdflink and cleared when leaving docpdfarch in the
    ''' linked cycle; tested with mbGEohneAktenretent in SpeicherOptionenChanged.
    ''' </summary>
    Private mbZweifach As Boolean
    ''' <summary>
    ''' Archive and link choices stored by SpeicherOptionenChanged. Before its first call both are
    ''' False, so ImageClicked returns no image.
    ''' </summary>
    Private mbArchiv As Boolean
    Private mbVerlinkt As Boolean
    ''' <summary>
    ''' Once none, whether from ELOstattEAkte or from an archived unlinked choice with neither text
    ''' nor graphic default, both methods keep returning none and never change it again.
    ''' </summary>
    Private eSpeicherformat As SFormate = SFormate.undefined

    Public Sub New(bSammelmahnungsModus As Boolean, bGEohneAktenretent As Boolean)
        Me.mbGEohneAktenretent = bGEohneAktenretent
        Me.mbSammelmahnungsModus = bSammelmahnungsModus
        Me.mbZweifach = False
        Me.mbArchiv = False
        Me.mbVerlinkt = False

        If Me.mbSammelmahnungsModus Then
            Me.mbGrafik = False
            Me.mbText = False
            Me.eSpeicherformat = SFormate.pdf
        Else
            If Helper.ELOstattEAkte Then
                Me.eSpeicherformat = SFormate.none
            Else
                ' Bit test on the default type: a default with both the grafik and text bits makes
                ' both flags True, which leads to document plus PDF.
                Dim eDefault As galvolin.bu.dms.EAkteDocumentType = galvolin.bu.dms.Data.DMSDocument.SaveFormatEAkteDefault()
                Me.mbGrafik = (CInt(eDefault) And CInt(galvolin.bu.dms.EAkteDocumentType.grafik)) = CInt(galvolin.bu.dms.EAkteDocumentType.grafik)
                Me.mbText = (CInt(eDefault) And CInt(galvolin.bu.dms.EAkteDocumentType.text)) = CInt(galvolin.bu.dms.EAkteDocumentType.text)
            End If
        End If
    End Sub

    Public Function GetSpeicherformat() As SFormate
        Return Me.eSpeicherformat
    End Function

    Public Function SpeicherOptionenChanged(ByRef sTooltipText As String, bArchiv As Boolean, bVerlinkt As Boolean, bInit As Boolean) As System.Drawing.Image
        Dim newSF As SFormate = SFormate.undefined

        ' Stored before any branch so that a later ImageClicked sees the same choices.
        Me.mbArchiv = bArchiv
        Me.mbVerlinkt = bVerlinkt

        If Me.mbSammelmahnungsModus Then
            newSF = SFormate.pdf
        ElseIf Me.eSpeicherformat = SFormate.none Then
            newSF = SFormate.none
        Else
            ' Without archiving the result is text when linked, else none. The stored format is
            ' left as it was, so GetSpeicherformat still returns the earlier value.
            If bArchiv = False Then
                'E-Akte Zusatzdokumente
                If bVerlinkt Then
                    newSF = SFormate.text
                Else
                    newSF = SFormate.none
                End If
            Else
                ' With the format reset here, the linked Select reaches Case Else and depends only
                ' on the defaults. Text-only gives doclink, or doc with mbGEohneAktenretent;
                ' otherwise docpdflink, or docpdfarch with mbGEohneAktenretent.
                Me.eSpeicherformat = SFormate.undefined
                If bVerlinkt Then
                    Select Case Me.eSpeicherformat
                        Case SFormate.doclink, SFormate.docpdflink
                        Case SFormate.pdf, SFormate.docpdfarch
                            If (Me.mbGEohneAktenretent) Or (Me.mbZweifach) Then
                                Me.eSpeicherformat = SFormate.docpdfarch
                            Else
                                Me.eSpeicherformat = SFormate.docpdflink
                            End If
                        Case SFormate.doc
                            If (Me.mbGEohneAktenretent) Or (Me.mbZweifach) Then
                                Me.eSpeicherformat = SFormate.doc
                            Else
                                Me.eSpeicherformat = SFormate.doclink
                            End If
                        Case Else
                            If (Me.mbText = True) And (Me.mbGrafik = False) Then
                                If Me.mbGEohneAktenretent Then
                                    Me.eSpeicherformat = SFormate.doc
                                Else
                                    Me.eSpeicherformat = SFormate.doclink
                                End If
                            Else
                                If Me.mbGEohneAktenretent Then
                                    Me.eSpeicherformat = SFormate.docpdfarch
                                Else
                                    Me.eSpeicherformat = SFormate.docpdflink
                                End If
                            End If
                    End Select
                Else     '-- bVerlinkt 
                    ' Unlinked: graphic plus text gives docpdfarch, graphic only gives pdf, text
                    ' only gives doc (the reset format matches neither docpdf value), and neither
                    ' gives none.
                    If Me.mbGrafik Then
                        If Me.mbText Then
                            Me.eSpeicherformat = SFormate.docpdfarch
                        Else
                            Me.eSpeicherformat = SFormate.pdf
                        End If
                    Else
                        If Me.mbText Then
                            If Me.eSpeicherformat = SFormate.docpdfarch Or _
                               Me.eSpeicherformat = SFormate.docpdflink Then
                                Me.eSpeicherformat = SFormate.docpdfarch
                            Else
                                Me.eSpeicherformat = SFormate.doc
                            End If
                        Else
                            Me.eSpeicherformat = SFormate.none
                        End If
                    End If
                    '-- bVerlinkt
                End If

                newSF = Me.eSpeicherformat
            End If
        End If

        ' Example: archived, linked, text-only default without mbGEohneAktenretent yields doclink,
        ' the image Word_dokument_verlinkt_16x16 and the tooltip "Dokument verlinkt".
        SpeicherOptionenChanged = GetImageFromValue(newSF)
        sTooltipText = Me.GetTooltipFromValue(newSF)
    End Function

    Public Function ImageClicked(ByRef sTooltipText As String) As System.Drawing.Image
        Dim newSF As SFormate

        If Me.mbSammelmahnungsModus Then
            newSF = SFormate.pdf
        ElseIf Me.eSpeicherformat = SFormate.none Then
            newSF = SFormate.none
        Else
            If Me.mbArchiv = False Then
                'E-Akte Zusatzdokumente
                If Me.mbVerlinkt Then
                    newSF = SFormate.text
                Else
                    newSF = SFormate.none
                End If
            Else
                ' Linked cycle for a text-only default without mbGEohneAktenretent: doclink,
                ' docpdflink, doc, docpdfarch, then doclink again. With mbGEohneAktenretent,
                ' docpdfarch moves to doc only for a text-only default and otherwise stays. Stored
                ' formats outside the Select, such as pdf, stay unchanged.
                If Me.mbVerlinkt Then
                    ' E-Akte Verlinkt
                    Select Case Me.eSpeicherformat
                        Case SFormate.doclink
                            Me.eSpeicherformat = SFormate.docpdflink

                        Case SFormate.doc
                            Me.eSpeicherformat = SFormate.docpdfarch

                        Case SFormate.docpdflink
                            If (Me.mbText = True) And (Me.mbGrafik = False) Then
                                Me.eSpeicherformat = SFormate.doc
                            Else
                                Me.eSpeicherformat = SFormate.docpdfarch
                            End If
                            Me.mbZweifach = True

                        Case SFormate.docpdfarch
                            If Me.mbGEohneAktenretent Then
                                If (Me.mbText = True) And (Me.mbGrafik = False) Then
                                    Me.eSpeicherformat = SFormate.doc
                                End If
                            Else
                                If (Me.mbText = True) And (Me.mbGrafik = False) Then
                                    Me.eSpeicherformat = SFormate.doclink
                                Else
                                    Me.eSpeicherformat = SFormate.docpdflink
                                End If

                                Me.mbZweifach = False
                            End If
                    End Select
                Else
                    ' Unlinked: graphic plus text stays docpdfarch, graphic only toggles pdf and
                    ' docpdfarch, and text only toggles doc and docpdfarch. With neither, a
                    ' message appears and the format is kept.
                    If Me.mbGrafik Then
                        If Me.mbText Then
                            Me.eSpeicherformat = SFormate.docpdfarch
                        Else
                            If Me.eSpeicherformat = SFormate.pdf Then
                                Me.eSpeicherformat = SFormate.docpdfarch
                            Else
                                Me.eSpeicherformat = SFormate.pdf
                            End If
                        End If
                    Else
                        If Me.mbText Then
                            If Me.eSpeicherformat = SFormate.doc Then
                                Me.eSpeicherformat = SFormate.docpdfarch
                            Else
                                Me.eSpeicherformat = SFormate.doc
                            End If
                        Else
                            MsgBox("Weder PDF noch Text?!?")
                        End If
                    End If
                End If
                newSF = Me.eSpeicherformat
            End If
        End If

        ' Tooltip and image come from the same value, so they always describe the same format.
        sTooltipText = Me.GetTooltipFromValue(newSF)

        Return GetImageFromValue(newSF)
    End Function

    Private Function GetTooltipFromValue(eSpFormat As SFormate) As String
        Dim sTooltip As String

        ' undefined and none map to an empty tooltip.
        Select Case eSpFormat
            Case SFormate.text
                sTooltip = "Original Textformat in Druckdateiverwaltung"
            Case SFormate.doc
                sTooltip = "Dokument archiviert"
            Case SFormate.doclink
                sTooltip = "Dokument verlinkt"
            Case SFormate.docpdflink
                sTooltip = "Dokument + PDF verlinkt"
            Case SFormate.docpdfarch
                sTooltip = "Dokument + PDF archiviert (Endfassung)"
            Case SFormate.pdf
                sTooltip = "PDF Datei archiviert (Endfassung)"
            Case Else
                sTooltip = String.Empty
        End Select

        GetTooltipFromValue = sTooltip
    End Function

    Private Function GetImageFromValue(eSpFormat As SFormate) As System.Drawing.Image
        Dim oImage As System.Drawing.Image = Nothing

        ' undefined and none give Nothing, so the caller receives no image.
        Select Case eSpFormat
            Case SFormate.text
                oImage = My.Resources.Word_nur_Text_neu
            Case SFormate.pdf
                oImage = My.Resources.PDF_dokument
            Case SFormate.docpdflink
                oImage = My.Resources.Word_Dokument_Pdf_verlinkt_neu
            Case SFormate.docpdfarch
                oImage = My.Resources.Word_Dokument_Pdf_archiviert_neu
            Case SFormate.doclink
                oImage = My.Resources.Word_dokument_verlinkt_16x16
            Case SFormate.doc
                oImage = My.Resources.Word_dokument_16x16
            Case Else
                oImage = Nothing
        End Select

        GetImageFromValue = oImage
    End Function

End Class
End Namespace
