''' <summary>
''' Holds an outline entry structure and two dispatch-only COM contracts. One contract pairs an
''' XDOMEA version string with its data. The other carries a transmission's shipment data: priority,
''' content, remark, sender and recipient IDs, flags for a receipt-confirmation request and a paper
''' process, and the nested XDOMEA payload.
''' </summary>
Public Structure iTextOutline
    Public Title As String
    Public Action As String
    Public Page As String
    Public Named As String
    ''' <summary>
    ''' Point is a value type, so an entry whose position was never set reads as (0,0), not Nothing.
    ''' </summary>
    Public Position As Point
End Structure

<Runtime.InteropServices.Guid("53104144-656D-47ec-9316-22E5DCF6D8C3"), _
Runtime.InteropServices.InterfaceType(Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch)> _
Public Interface _T_XDOMEA

    <Runtime.InteropServices.DispId(1)> Property XDOMEA_Version() As String
    ''' <summary>
    ''' Enthält alle zu einer übermittelten Akte, zu einem Schriftgutobjekt bzw. Vorgang zugehörigen Daten.
    ''' </summary>
    ''' <remarks>1</remarks>
    <Runtime.InteropServices.DispId(2)> Property XDOMEA_Daten() As XDOMEA_Daten

End Interface

<Runtime.InteropServices.Guid("586D8FB1-CC52-455a-8817-7285DDE1EBBC"), _
Runtime.InteropServices.InterfaceType(Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch)> _
Public Interface _Sendungsdaten

    <Runtime.InteropServices.DispId(1)> Property Sendungsprioritaet() As String
    <Runtime.InteropServices.DispId(2)> Property Sendungsinhalt() As WLT_String
    <Runtime.InteropServices.DispId(3)> Property Bemerkung() As String
    <Runtime.InteropServices.DispId(4)> Property Absenderkennung() As String
    <Runtime.InteropServices.DispId(5)> Property Empfaengerkennung() As String
    ''' <summary>
    ''' Both flags are Booleans, so an unset value reads as False.
    ''' </summary>
    <Runtime.InteropServices.DispId(6)> Property Eingangsbestaetigungswunsch() As Boolean
    <Runtime.InteropServices.DispId(7)> Property Papiervorgang() As Boolean
    ''' <summary>
    ''' The shipment nests its content through T_XDOMEA, which holds the version string and the
    ''' XDOMEA_Daten.
    ''' </summary>
    <Runtime.InteropServices.DispId(8)> Property XDOMEA() As T_XDOMEA

End Interface
