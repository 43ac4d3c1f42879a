' Default bodies for the query methods of DMSDocumentDataSourceBase. Every Overridable query here
' throws a NotImplementedException built by one shared helper, so a data source has to override
' each query it offers. The only member with a working default is EnsureFileCanBeAccessed. Public
' members can be overridden by any subclass, Friend ones only by subclasses in this assembly.
Imports galvolin.bu.dms.Data

Namespace Data.DataSources

    ''' <summary>
    ''' Queries that the SQL data source overrides. A data source that does not support one throws,
    ''' as QueryDocumentsByUser does.
    ''' </summary>
    Partial Public MustInherit Class DMSDocumentDataSourceBase

        ''' <summary>
        ''' The helper returns the exception instead of throwing it, so each caller writes Throw
        ''' itself: the compiler then sees that the Function never runs off its end, and the stack
        ''' trace starts in the query that was called. The German message embeds the signature text,
        ''' e.g. "Function QueryDocumentCount() As Long".
        ''' </summary>
        Private Shared Function NotImplemented(signature As String) As NotImplementedException
            Return New NotImplementedException($"Die Methode ""{signature}"" ist nicht imeplementiert")
        End Function

        Public Overridable Function QueryDocumentRecordIDs(DMSModes As DMSModes?, cAkte As Aktennummer) As List(Of Integer)
            Throw NotImplemented("Function QueryDocumentRecordIDs(DMSModes As DMSModes?, cAkte As Aktennummer) As List(Of Integer)")
        End Function

        Public Overridable Function QueryDocumentCountByDate(datefrom As Date, dateto As Date) As Long
            Throw NotImplemented("Function QueryDocumentCountByDate(datefrom As Date, dateto As Date) As Long")
        End Function

        Public Overridable Function QueryAktenByDocumentDate(datefrom As Date, dateto As Date) As List(Of Aktennummer)
            Throw NotImplemented("Function QueryAktenByDocumentDate(datefrom As Date, dateto As Date) As List(Of Aktennummer)")
        End Function

        ''' <summary>
        ''' The list-taking queries get a DMSDocumentListBase from the caller as RetList and return
        ''' an Integer; the base version throws before touching RetList, so the caller's list is
        ''' left as it was.
        ''' </summary>
        Public Overridable Function QueryDocuments(cAkte As Aktennummer, datefrom As Date, dateto As Date, RetList As DMSDocumentListBase) As Integer
            Throw NotImplemented("Function QueryDocuments(cAkte As Aktennummer, datefrom As Date, dateto As Date, RetList As DMSDocumentListBase) As Integer")
        End Function

        ''' <summary>
        ''' QueryDocumentCount is overloaded, once without arguments and once with a nullable
        ''' DMSModes plus a case number; both defaults throw.
        ''' </summary>
        Public Overridable Function QueryDocumentCount() As Long
            Throw NotImplemented("Function QueryDocumentCount() As Long")
        End Function

        Public Overridable Function QueryDocumentCount(DMSModes As DMSModes?, cAkte As Aktennummer) As Long
            Throw NotImplemented("Function QueryDocumentCount(DMSModes As DMSModes?, cAkte As Aktennummer) As Long")
        End Function

        Friend Overridable Function QueryDocumentsAJG(iJahrgang As Integer, RetList As DMSDocumentListBase) As Integer
            Throw NotImplemented("Function QueryDocumentsAJG(iJahrgang As Integer, RetList As DMSDocumentListBase) As Integer")
        End Function

        Friend Overridable Function QueryDocumentsAttachmentOf(dmsDoc As DMSDocumentFields, RetList As DMSDocumentListBase) As Integer
            Throw NotImplemented("Function QueryDocumentsAttachmentOf(dmsDoc As DMSDocumentFields, RetList As DMSDocumentListBase) As Integer")
        End Function

        ''' <summary>
        ''' The DDMode queries share one filter set (DMSModes, case, two nullable user numbers,
        ''' nullable date range); the Ex forms add bPivotRecIDForward, iPivotRecID and firstCount,
        ''' and the CountOnly form drops those and the list.
        ''' </summary>
        Friend Overridable Function QueryDocumentsDDModeEx(DMSModes As DMSModes, cAkte As Aktennummer, DDUserNumber As Integer?, userNumber As Integer?, dateFrom As Date?, dateTo As Date?, bPivotRecIDForward As Boolean?, iPivotRecID As Integer, firstCount As Integer, RetList As DMSDocumentListBase) As Integer
            ' For the long parameter lists the message shortens the signature to "(...)".
            Throw NotImplemented("Function QueryDocumentsDDModeEx(...) As Integer")
        End Function

        Public Overridable Function QueryRecordIDsDDModeEx(DMSModes As DMSModes, cAkte As Aktennummer, DDUserNumber As Integer?, userNumber As Integer?, dateFrom As Date?, dateTo As Date?, bPivotRecIDForward As Boolean?, iPivotRecID As Integer, firstCount As Integer) As List(Of Integer)
            Throw NotImplemented("Function QueryRecordIDsDDModeEx(...) As List(Of Integer)")
        End Function

        Public Overridable Function QueryDocumentsDDModeCountOnly(DMSModes As DMSModes, cAkte As Aktennummer, DDUserNumber As Integer?, userNumber As Integer?, dateFrom As Date?, dateTo As Date?) As Integer
            Throw NotImplemented("Function QueryDocumentsDDModeCountOnly(...) As Integer")
        End Function

        ''' <summary>
        ''' Unlike the Ex form, this one takes both user numbers as plain Integer rather than
        ''' Integer?, and it has no date range.
        ''' </summary>
        Friend Overridable Function QueryDocumentsDDMode(DMSModes As DMSModes, cAkte As Aktennummer, DDUserNumber As Integer, userNumber As Integer, RetList As DMSDocumentListBase) As Integer
            Throw NotImplemented("Function QueryDocumentsDDMode(...) As Integer")
        End Function

        Friend Overridable Function QueryDocumentsByDocVerfCreationDates(verfCreationDateStart As Date, verfCreationDateEnd As Date, vTypes() As DMSDocumentVefuegungFields.EnumType, isVerfCompleted As Boolean?, UserIDFrom As Integer?, UserIDTo As Integer?, Retlist As DMSDocumentListBase) As Integer
            Throw NotImplemented("Function QueryDocumentsByDocVerfCreationDates(...) As Integer")
        End Function

        ''' <summary>
        ''' Being a Sub, it has no result; the default throws before touching the DMSDocumentFolder
        ''' it is given.
        ''' </summary>
        Friend Overridable Sub QueryDocumentsForAllFolders(rootFolder As DMSDocumentFolder)
            Throw NotImplemented("Sub QueryDocumentsForAllFolders(rootFolder As DMSDocumentFolder)")
        End Sub

        ''' <summary>True when the file can be read; a source that keeps its files elsewhere fetches it first.</summary>
        Friend Overridable Function EnsureFileCanBeAccessed(sFilename As String) As Boolean
            ' The base version fetches nothing: it returns FileExists for the name exactly as
            ' given.
            Return FileExists(sFilename)
        End Function

    End Class

End Namespace
