' Two factories rebuild note delete and note save callbacks from queued XML files, each matched by
' its own extension and by the callback's full type name. The file overload reads a disposable
' DMSDocumentNotiz and copies it into DMSDocumentNotizFields before the Using block disposes the
' source, so the callback holds only the copy.
Imports System.ComponentModel
Imports galvolin.common
Imports galvolin.common.types
Imports galvolin.bu.dms.Callback
Imports galvolin.common.out
Imports galvolin.bu.dms.Data.DataSources
Imports talrevik.bu.dms.CollectiveDocument.Data.DataSources

Namespace Data


    Friend Class DMSDocumentNotizDeleteCallBackFactory
        Implements ICallBackFactory

        ''' <summary>
        ''' Returns an empty callback with no file name or fields; the arguments are not used.
        ''' </summary>
        Public Function CreateInstance(ParamArray parameters() As Object) As ICallback Implements ICallBackFactory.CreateInstance
            Return New DMSDocumentNotizDeleteCallBack()
        End Function

        Public Function CreateInstance(ByVal filename As String) As ICallback Implements ICallBackFactory.CreateInstance
            Dim cb As New DMSDocumentNotizDeleteCallBack

            cb.FileName = filename
            ' The copy has to be made inside Using, because savedfields is disposed at End Using.
            Using savedfields As DMSDocumentNotiz = XMLFileSerialization.DeserializeType(Of DMSDocumentNotiz)(filename)
                cb.DMSDocumentNotizFields = New DMSDocumentNotizFields(savedfields)
            End Using
            Return cb
        End Function

        Public ReadOnly Property FileExtension As String Implements ICallBackFactory.FileExtension
            Get
                Return ".notizdelxml"
            End Get
        End Property

        Public ReadOnly Property Name As String Implements ICallBackFactory.Name
            Get
                ' The name is the callback's full type name, so renaming or moving that class
                ' changes the key this factory is found by.
                Return GetType(DMSDocumentNotizDeleteCallBack).ToString
            End Get
        End Property
    End Class

    Friend Class DMSDocumentNotizSaveCallBackFactory
        Implements ICallBackFactory

        Public Function CreateInstance(ParamArray parameters() As Object) As ICallback Implements ICallBackFactory.CreateInstance
            Return New DMSDocumentNotizSaveCallBack()
        End Function

        Public Function CreateInstance(ByVal filename As String) As ICallback Implements ICallBackFactory.CreateInstance
            Dim cb As New DMSDocumentNotizSaveCallBack

            cb.FileName = filename
            ' Same pattern as the delete factory: the path is stored and the note is copied before
            ' disposal.
            Using savedfields As DMSDocumentNotiz = XMLFileSerialization.DeserializeType(Of DMSDocumentNotiz)(filename)
                cb.DMSDocumentNotizFields = New DMSDocumentNotizFields(savedfields)
            End Using
            Return cb
        End Function

        Public ReadOnly Property FileExtension As String Implements ICallBackFactory.FileExtension
            Get
                Return ".notizsavexml"
            End Get
        End Property

        Public ReadOnly Property Name As String Implements ICallBackFactory.Name
            Get
                Return GetType(DMSDocumentNotizSaveCallBack).ToString
            End Get
        End Property
    End Class

End Namespace
