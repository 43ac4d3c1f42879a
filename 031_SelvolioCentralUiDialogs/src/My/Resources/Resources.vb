Namespace My.Resources

    ''' <summary>
    ''' The images that the assembly carries (Resources\*.png, embedded under the file's name).
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module Resources

        Friend ReadOnly Property info_new3() As Global.System.Drawing.Bitmap
            Get
                Using stream = GetType(Resources).Assembly.GetManifestResourceStream("Selvolio.Central.Ui.Dialogs.info_new3.png")
                    Return New Global.System.Drawing.Bitmap(stream)
                End Using
            End Get
        End Property

    End Module

End Namespace
