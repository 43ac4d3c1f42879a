Partial Public Class WDMClass

    ''' <summary>
    ''' Raise when logging messages during sql conversion
    ''' </summary>
    ''' <param name="sMessage"></param>
    ''' <remarks></remarks>
    Public Delegate Sub LogSQLConversionEventHandler(ByVal sMessage As String)

    ''' <summary>
    ''' Raise to show the progress of the conversion process.
    ''' Helpful for progressbars...
    ''' </summary>
    ''' <param name="sTable"></param>
    ''' <param name="lCurData"></param>
    ''' <param name="lNumData"></param>
    ''' <param name="Cancel"></param>
    ''' <remarks></remarks>
    Public Delegate Sub SQLConversionProgressEventHandler(ByVal sTable As String, _
                                       ByVal lCurData As Integer, _
                                       ByVal lNumData As Integer, _
                                       ByRef Cancel As Boolean)
    ''' <summary>
    ''' Raise when the contents of the Masken-List has been changed and the user can refresh
    ''' </summary>
    ''' <remarks></remarks>
    Public Delegate Sub MaskenListeChangedEventHandler()

    ''' <summary>
    ''' Raise when when a masken record is deleted and there are links to delete
    ''' </summary>
    ''' <param name="sMaskenName"></param>
    ''' <remarks>If Cancel is set to True by the event the delete procedure is cancelled</remarks>
    Public Delegate Sub QueryDeleteMaskeEventHandler(ByVal sMaskenName As String, ByRef Cancel As Boolean)

    ''' <summary>
    ''' Raise when deleting a var record and this var is used by other masks
    ''' </summary>
    ''' <param name="sVarName"></param>
    ''' <param name="bInMaske"></param>
    ''' <param name="lMaskenCnt"></param>
    ''' <param name="lRecordCnt"></param>
    ''' <remarks>If Cancel is set to True by the event the delete Procedure is cancelled</remarks>
    Public Delegate Sub QueryDeleteVarEventHandler(ByVal sVarName As String, ByVal bInMaske As Boolean, ByVal lMaskenCnt As Integer, ByVal lRecordCnt As Integer, ByRef Cancel As Boolean)
    ''' <summary>
    ''' Raise when deleting a pool record and this pool is been used
    ''' </summary>
    ''' <param name="lPoolId"></param>
    ''' <param name="lNumMasken"></param>
    ''' <param name="Cancel"></param>
    ''' <remarks></remarks>
    Public Delegate Sub QueryDeletePoolEventHandler(ByVal lPoolId As Integer, _
                                 ByVal lNumMasken As Integer, _
                                 ByRef Cancel As Boolean)

    ''' <summary>
    ''' Handlers answer through the ByRef Cancel flag. The case data is identified by pool id and
    ''' sAktenNr.
    ''' </summary>
    Public Delegate Sub QueryDeleteDatenEventHandler(ByVal lPoolId As Integer, _
                                  ByVal sAktenNr As String, _
                                  ByRef Cancel As Boolean)

    ''' <summary>
    ''' Handlers answer through the ByRef Cancel flag for the named mask.
    ''' </summary>
    Public Delegate Sub QueryAddMaskeEventHandler(ByVal sMaskenName As String, _
                               ByRef Cancel As Boolean)


End Class
