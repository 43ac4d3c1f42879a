' Factory for Postkorb info save callbacks; for a queued file it stores only the path and reads
' nothing from it.
Imports galvolin.bu.dms.Callback
Imports galvolin.bu.dms.Data.DataSources

Namespace Data


    Friend Class DMSPostkorbInfoSaveCallBackFactory
        Implements ICallBackFactory

        Public Function CreateInstance(ParamArray parameters() As Object) As ICallback Implements ICallBackFactory.CreateInstance
            Return New DMSPostkorbInfoSaveCallBack()
        End Function

        Public Function CreateInstance(ByVal filename As String) As ICallback Implements ICallBackFactory.CreateInstance
            Dim cb As New DMSPostkorbInfoSaveCallBack

            cb.FileName = filename
            Return cb
        End Function

        Public ReadOnly Property FileExtension As String Implements ICallBackFactory.FileExtension
            Get
                Return ".pkinfosavexml"
            End Get
        End Property

        Public ReadOnly Property Name As String Implements ICallBackFactory.Name
            Get
                ' The name equals the extension, so this factory is found under ".pkinfosavexml".
                Return FileExtension
            End Get
        End Property
    End Class

End Namespace
