''' <summary>
''' Data holder for one entry of a follow-up list: file identifiers, clerks, unit, due date and
''' time, reason text and code, cycle, note, archived flag, entry GUID, remark, pool path and a sort
''' key; it has no logic.
''' </summary>
Public Class clsWiedervorlagenlisteItem


	Property sAktennummer As String
	Property sAktSB As String
	Property sSB As String
	Property iReferat As Integer
   Property dtWVDatum As Date
   Property sKennzeichen As String
	Property sAktenkurzBezeichnung As String
	Property sWVGrund As String
	Property lWVGrund As Integer
   Property lWVZeit As Date
   Property sWVZyklus As String
   Property lNummer As Integer
   Property lUkto As Integer ' nur gefüllt, wenn kanzlei-spezifischer aktennummernkreis
   Property lJahr As Integer ' nur gefüllt, wenn kanzlei-spezifischer aktennummernkreis
   Property sSortField As String
   Property sAktennotiz As String
   Property bAbgelegt As Boolean
   Property GUIDWiedervorlage As Guid
   Property sBemerkung As String
   Property sPoolPath As String
 End Class
