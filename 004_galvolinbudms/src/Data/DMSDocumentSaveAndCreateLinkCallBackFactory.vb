' Factory for save-and-create-link callbacks, matched by the .docsavenlinkxml extension and the
' DMSDocument_SaveAndCreateLinkFor name.
Imports galvolin.bu.dms.Callback
Imports galvolin.bu.dms.Data.DataSources

Namespace Data


    Friend Class DMSDocumentSaveAndCreateLinkCallBackFactory
        Implements ICallBackFactory

        Public Function CreateInstance(ParamArray parameters() As Object) As ICallback Implements ICallBackFactory.CreateInstance
            Return New DMSDocumentSaveAndCreateLinkCallBack
        End Function

        ''' <summary>
        ''' Only the path is stored. Unlike the document save factories, nothing is read from the
        ''' file here, so its contents are left to the callback.
        ''' </summary>
        Public Function CreateInstance(ByVal filename As String) As ICallback Implements ICallBackFactory.CreateInstance
            Return New DMSDocumentSaveAndCreateLinkCallBack With
            {
                .FileName = filename
            }
        End Function

        Public ReadOnly Property Name As String Implements ICallBackFactory.Name
            Get
                Return DMSDocumentDataSourceBase.SpecialImplementations.DMSDocument_SaveAndCreateLinkFor.ToString
            End Get
        End Property

        Public ReadOnly Property FileExtension As String Implements ICallBackFactory.FileExtension
            Get
                Return ".docsavenlinkxml"
            End Get
        End Property
    End Class
End Namespace
