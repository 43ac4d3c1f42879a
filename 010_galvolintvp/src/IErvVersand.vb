' Declares an IDispatch COM interface with three EgvpExport overloads. Each overload is pinned to
' its own DispId (2, 3, 4) because dispatch callers bind by name and id, not by parameter list.
Imports System.Runtime.InteropServices

<Obsolete("Verwende talrevik.rae.communication.elrev.dll")>
<Guid("BB5B3B46-0D81-4811-B20E-E9022BBA66CF")>
<InterfaceType(ComInterfaceType.InterfaceIsIDispatch)>
Public Interface IErvVersand
    ''' <summary>
    ''' bProcilonExport is optional and defaults to False for callers that leave it out.
    ''' </summary>
    <DispId(2)>
    Function EgvpExport(ByVal sDateien As String, ByVal sGericht As String, ByVal sUrkundennummer As String, ByVal sBetreff As String, ByVal lSignaturNiveau As Integer, Optional ByVal bProcilonExport As Boolean = False) As Boolean
    ''' <summary>
    ''' Besides the Boolean result, failure text comes back through the ByRef errorText.
    ''' </summary>
    <DispId(3)>
    Function EgvpExport(ByVal messageFile As String, ByVal documents As EGVPDocuments, ByVal govelloId As String, ByVal subject As String, ByVal neededLevel As SignaturLevel, ByRef errorText As String) As Boolean
    <DispId(4)>
    Function EgvpExport(ByVal messageCreator As galvolin.tvp.MessageCreator.IMessageCreator, ByVal documents As EGVPDocuments, ByRef errorText As String) As Boolean
End Interface
