' Two factories rebuild Verfuegung delete and save callbacks from queued XML files, each matched
' by its own extension and by the callback's full type name. The file overload reads a disposable
' DMSDocumentVerfuegung and wraps it in DMSDocumentVefuegungFields before the Using block disposes
' the source, so the callback keeps only that copy.
Imports galvolin.bu.dms.Callback
Imports galvolin.bu.dms.Data.DataSources

Namespace Data


    Friend Class DMSDocumentVerfuegungDeleteCallBackFactory
        Implements ICallBackFactory

        ''' <summary>
        ''' Returns an empty callback with no file name or fields; the arguments are not used.
        ''' </summary>
        Public Function CreateInstance(ParamArray parameters() As Object) As ICallback Implements ICallBackFactory.CreateInstance
            Return New DMSDocumentVerfuegungDeleteCallBack()
        End Function

        Public Function CreateInstance(ByVal filename As String) As ICallback Implements ICallBackFactory.CreateInstance
            Dim cb As New DMSDocumentVerfuegungDeleteCallBack

            cb.FileName = filename
            ' The fields object must be built inside Using, because savedfields is disposed at End
            ' Using.
            Using savedfields As DMSDocumentVerfuegung = XMLFileSerialization.DeserializeType(Of DMSDocumentVerfuegung)(filename)
                cb.DMSDocumentVefuegungFields = New DMSDocumentVefuegungFields(savedfields)
            End Using
            Return cb
        End Function

        Public ReadOnly Property FileExtension As String Implements ICallBackFactory.FileExtension
            Get
                Return ".verfdelxml"
            End Get
        End Property

        Public ReadOnly Property Name As String Implements ICallBackFactory.Name
            Get
                ' Keyed by full type name, so renaming or moving the callback class changes how
                ' this factory is found.
                Return GetType(DMSDocumentVerfuegungDeleteCallBack).ToString
            End Get
        End Property
    End Class

    Friend Class DMSDocumentVerfuegungSaveCallBackFactory
        Implements ICallBackFactory

        Public Function CreateInstance(ParamArray parameters() As Object) As ICallback Implements ICallBackFactory.CreateInstance
            Return New DMSDocumentVerfuegungSaveCallBack()
        End Function

        Public Function CreateInstance(ByVal filename As String) As ICallback Implements ICallBackFactory.CreateInstance
            Dim cb As New DMSDocumentVerfuegungSaveCallBack

            cb.FileName = filename
            ' Same order as the delete factory: store the path, then copy the Verfuegung before
            ' its source is disposed.
            Using savedfields As DMSDocumentVerfuegung = XMLFileSerialization.DeserializeType(Of DMSDocumentVerfuegung)(filename)
                cb.DMSDocumentVefuegungFields = New DMSDocumentVefuegungFields(savedfields)
            End Using
            Return cb
        End Function

        Public ReadOnly Property FileExtension As String Implements ICallBackFactory.FileExtension
            Get
                Return ".verfsavexml"
            End Get
        End Property

        Public ReadOnly Property Name As String Implements ICallBackFactory.Name
            Get
                Return GetType(DMSDocumentVerfuegungSaveCallBack).ToString
            End Get
        End Property
    End Class

End Namespace
