' Declares a COM-visible contract, identified by a fixed Guid, for writing single address protocol
' entries.
Imports System.Runtime.InteropServices

<ComVisible(True), Guid("9ED14F4C-4D69-4F58-8A1C-CCC7ADB3E03A")>
Public Interface IAddressProtocolWriter

	Sub Write(entry As AddressProtocolEntry)

End Interface
