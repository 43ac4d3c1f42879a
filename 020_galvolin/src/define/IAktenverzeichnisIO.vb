Namespace define.zv
    ''' <summary>
    ''' The case directory I/O of the ZV module (selvolio.zv.Akten.Verzeichnisse.AktenverzeichnisIO).
    ''' </summary>
    Public Interface IAktenverzeichnisIO
    End Interface
End Namespace
