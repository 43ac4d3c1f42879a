' Records in TextView.log what happened to a document's file. A TextViewData entry is filled from
' a DMSDocumentFields through CopyValues, and its status and program are set before
' TextViewSave.Save appends it as one line. Neither CopyValues nor Save throws: each returns False
' and leaves the exception message in the entry's LastError.
Imports System.IO
Imports galvolin.bu.dms.Data

Namespace Global.rm.Textview.Data

    ''' <summary>What happened to the file of a document, as the text view log records it.</summary>
    Public Enum TextViewFileStatus
        ''' <summary>
        ''' Save writes these members by name (for example ArchiveDocument), not by number.
        ''' </summary>
        PutDMSDocument = 1
        ModifyDMSDocument = 2
        ArchiveDocument = 3
        DeleteDMSDocument = 4
    End Enum

    ''' <summary>The program a logged document comes from.</summary>
    Public Enum TextViewAufrufer
        Excludiert = 0
        DMS = 1
    End Enum

    ''' <summary>One entry of the text view log, taken from a document's fields.</summary>
    Public Class TextViewData
        Public Property RecordID As Integer
        Public Property Akte As String
        Public Property DateinameMitPfad As String
        Public Property Programm As String
        Public Property Dateistatus As TextViewFileStatus
        Public Property LastError As String

        Public Function CopyValues(doc As DMSDocumentFields) As Boolean
            Try
                RecordID = doc.RecordID
                ' A document without an Akte logs an empty field rather than failing.
                Akte = If(doc.Akte Is Nothing, String.Empty, doc.Akte.ToString)
                DateinameMitPfad = doc.Dateiname
                ' Only documents whose source is DD or text get "DMS" here, and all others get an
                ' empty program; SetProgramm can overwrite either value afterwards.
                Programm = If(doc.IsQuelleDDOrText, TextViewAufrufer.DMS.ToString, String.Empty)
                Return True
            Catch ex As Exception
                LastError = ex.Message
                Return False
            End Try
        End Function

        Public Sub SetProgramm(aufrufer As TextViewAufrufer)
            Programm = aufrufer.ToString
        End Sub

        Public Sub SetDateistatus(status As TextViewFileStatus)
            Dateistatus = status
        End Sub
    End Class

    ''' <summary>Appends text view entries, one tab-separated line each, to TextView.log in the log folder.</summary>
    Public Class TextViewSave
        Implements IDisposable

        ''' <summary>
        ''' The path is fixed when the instance is created, so a later change of the log folder
        ''' setting does not move an existing saver.
        ''' </summary>
        Private ReadOnly _file As String = Path.Combine(galvolin.bu.Tools.LogfilePath.RANoNothing, "TextView.log")

        Public ReadOnly Property CanSave As Boolean
            Get
                ' Only the folder is checked, because AppendAllText creates the file itself; Save
                ' does not call this.
                Return Directory.Exists(Path.GetDirectoryName(_file))
            End Get
        End Property

        Public Function Save(data As TextViewData) As Boolean
            Try
                ' The line holds the local time in the sortable "s" format (yyyy-MM-ddTHH:mm:ss),
                ' then RecordID, Akte, the status name, Programm and the path, joined by tabs.
                File.AppendAllText(_file, String.Join(vbTab, Date.Now.ToString("s"), data.RecordID, data.Akte, data.Dateistatus, data.Programm, data.DateinameMitPfad) & Environment.NewLine)
                Return True
            Catch ex As Exception
                data.LastError = ex.Message
                Return False
            End Try
        End Function

        ''' <summary>
        ''' There is nothing to release, because each Save opens and closes the file itself.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

End Namespace
