' Factory for document delete callbacks. A new callback gets this factory's .docdelxml extension,
' while a queued file is deserialized directly into a complete DMSDocumentDeleteCallBack.
Imports galvolin.bu.dms.Callback
Imports galvolin.bu.dms.Data.DataSources

Namespace Data


    Class DeleteDocumentFactory
        Implements ICallBackFactory
        Public Function CreateInstance(ParamArray parameters() As Object) As ICallback Implements ICallBackFactory.CreateInstance
            Dim oCallBack As New DMSDocumentDeleteCallBack
            ' The cast reaches the FileExtension declared on DMSDocumentCallBack, so the new
            ' callback carries the same extension this factory is matched by.
            DirectCast(oCallBack, DMSDocumentCallBack).FileExtension = Me.FileExtension
            Return oCallBack
        End Function

        Public Function CreateInstance(ByVal filename As String) As ICallback Implements ICallBackFactory.CreateInstance
            ' The whole callback, not only its fields, is read from the file. FileExtension is
            ' marked XmlIgnore on DMSDocumentCallBack and is not set here.
            Return XMLFileSerialization.DeserializeType(Of DMSDocumentDeleteCallBack)(filename)
        End Function

        Public ReadOnly Property FileExtension As String Implements ICallBackFactory.FileExtension
            Get
                Return ".docdelxml"
            End Get
        End Property

        Public ReadOnly Property Name As String Implements ICallBackFactory.Name
            Get
                Return DMSDocumentDataSourceBase.SpecialImplementations.DMSDocument_Delete.ToString
            End Get
        End Property
    End Class

End Namespace
