Imports System.IO

''' <summary>How this workstation runs: as a mobile box, as a cloud box, with a local rights file.</summary>
Friend Module SystemInfo

    ''' <summary>m-box.flg in the data path (RARuntime sets IsMobileBoxIntern at start).</summary>
    Public ReadOnly Property IsMobileBoxActive As Boolean
        Get
            Return IsMobileBoxIntern
        End Get
    End Property

    ''' <summary>c-box.flg in the data path.</summary>
    Public ReadOnly Property IsCloudBoxActive As Boolean
        Get
            Return Not String.IsNullOrEmpty(mvarsDatPath) AndAlso File.Exists(Path.Combine(mvarsDatPath, "c-box.flg"))
        End Get
    End Property

    ''' <summary>The local rights file &lt;drive&gt;\ra\nbrechte.ini that RAGetProfile prefers to rechte.ini.</summary>
    Public ReadOnly Property IsNbRechteFileExisting As Boolean
        Get
            Return File.Exists(Path.Combine(gsLocalInstallDrive, "ra", "nbrechte.ini"))
        End Get
    End Property
End Module
