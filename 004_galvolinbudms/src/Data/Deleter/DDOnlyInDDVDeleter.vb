' Handles deletion without removing anything, because this Delete fully replaces the base version
' and so no archiving or file cleanup runs. Draft and outdated KTV or Word sources are switched to
' the matching print-file source, and archived Insolvenz and OpenOffice sources to theirs. The
' document is then saved. The listed no-op sources and any unlisted value are left as they are,
' with no save.
Imports galvolin.bu.dms.Data
Imports galvolin.common.ramain

Namespace Data.Deleter
Friend Class DDOnlyInDDVDeleter
    Inherits DDDeleter

    Private Shared _Tracer As New clsTraceNet("DDOnlyInDDVDel")

    Public Overrides ReadOnly Property Tracer() As clsTraceNet
        Get
            Return _Tracer
        End Get
    End Property

    Public Overrides Sub Delete(doc As DMSDocument)
        Tracer.funcIn()

        Dim sPath As String, sFileName As String, sExt As String
        sPath = doc.DataSource.GetFilePath(doc.Dateiname, , True)
        sFileName = doc.Dateiname
        sExt = RAFileHelper.GetFileExtensionLCase(doc.Dateiname)

        ' Each changed source is saved at once, and a source already at its target, such as
        ' Insolvenz_Druckdatei, is still written again.
        Select Case doc.Quelle
            Case DMSDocument.EnumQuelle.KTV_Entwurf_PDF, DMSDocument.EnumQuelle.Veraltet_KTVDocAndPreViewAR, DMSDocument.EnumQuelle.KTV_Entwurf_Text, DMSDocument.EnumQuelle.KTV_Entwurf_PDF_Text
                doc.Quelle = DMSDocument.EnumQuelle.KTV_Druckdatei
                doc.Save()
            Case DMSDocument.EnumQuelle.Word_Entwurf_PDF, DMSDocument.EnumQuelle.Veraltet_WordDocAndPreViewAR, DMSDocument.EnumQuelle.Word_Entwurf_Text, DMSDocument.EnumQuelle.Word_Entwurf_PDF_Text
                doc.Quelle = DMSDocument.EnumQuelle.Word_Druckdatei
                doc.Save()
            Case DMSDocument.EnumQuelle.Insolvenz_Archiviert, DMSDocument.EnumQuelle.Insolvenz_Druckdatei
                doc.Quelle = DMSDocument.EnumQuelle.Insolvenz_Druckdatei
                doc.Save()
            Case DMSDocument.EnumQuelle.OpenOffice_Archiviert, DMSDocument.EnumQuelle.OpenOffice_Druckdatei
                doc.Quelle = DMSDocument.EnumQuelle.OpenOffice_Druckdatei
                doc.Save()
            ' These cases change nothing, with the same effect as a value that is not listed at
            ' all.
            Case DMSDocument.EnumQuelle._Unbekannt
                'Nop
            Case DMSDocument.EnumQuelle.LotusNotes
                'Nop
            Case DMSDocument.EnumQuelle.Audio
                'Nop
            Case DMSDocument.EnumQuelle.Veraltet_EWF_Archiv
                'Nop
        End Select

        Tracer.funcOut()
    End Sub

End Class
End Namespace
