Imports System.Runtime.InteropServices

''' <summary>
''' Not in use, only for interop!
''' </summary>
<ComVisible(True), Guid("C1C02E70-82CC-4569-840B-694000CA4ECA")> _
Public Interface IAddressRelationsRemover

	''' <summary>
	''' Removes relations of an container described by the parameters
	''' </summary>
	''' <returns>Information about number of removed relations.</returns>
	Function RemoveAddressRelations(param As RemoveAddressRelationsParams) As RemoveAddressRelationsResult

End Interface
