' Contract for maintenance jobs; it adds nothing beyond the inherited job interface.
Imports System.ComponentModel
Imports galvolin.bu.dms.Data.DataSources

Namespace Data.Maintainance

    Public Interface IMaintainanceJob

        Inherits Interfaces.IJob
    End Interface

End Namespace
