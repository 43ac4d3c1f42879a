' Declares only the shape of an Akte object, with no behaviour: scalar members typed String,
' Boolean, Integer, Double, Date and Byte, one AktenTyp, one linked IInfoDatei and five List
' properties of related interfaces. Three members are ReadOnly, so an implementation supplies
' their values and callers cannot assign them; every other member is read-write.
Imports galvolin.stm
Namespace bu.stm
Public Interface IAkte
    Property sdiktatzeichenerfasser As String
    Property OnlineAufschlagArt As Integer
    Property dOnlineAufschlag As Double
    Property bHonorarVereinbarung As Boolean
    Property bWebAkte As Boolean
    Property bGegner1_istBevollm As Boolean
    Property bUnterAktenAlteStruktur As Boolean
    Property sUnterAkteZurHauptakte As String
    Property sHauptAkteZurUnterakte As String
    Property bAkteAusDatenImport As Boolean
    Property bAkteImportiert As Boolean
    Property bAkteIstAbgelegt As Boolean
    ''' <summary>
    ''' ReadOnly, like sAktenkurzinfo and sAktensachbearbeiterBezeichnung further down: callers can
    ''' read these three but never set them, so any change has to happen inside the implementation.
    ''' </summary>
    ReadOnly Property bAktenNotizIstRTF As Boolean
    Property bNotarAkte As Boolean
    Property bVorsteuerAbzug As Boolean
    Property cAktenumsatz As Double
    Property cGegenstandswert As Double
    Property cStundensatz As Double
    Property dtAblagedatum As Date
    Property dtAnlagedatum As Date
    Property lAblagenummer As Integer
    Property lAktenJahrgang As Integer
    Property lAktenTyp As AktenTyp
    Property lAnzahlAuftraggeber As Integer
    Property lLaufendenummer As Integer
    Property lMindestZeit As Integer
    Property lReferat As Integer
    Property sAktenArt As String
    Property sAktenBemerkung As String
    Property sAktenkennzeichen As String
    Property sAktenkurzbezeichnung As String
    Property sAktenlangbezeichnung As String
    Property sAktenNotiz As String
    Property sAktennummer As String
    Property sAktensachbearbeiter As String
    Property sAktenStandort As String
    Property sGerichtsstand As String
    Property sHonorarschlüssel As String
    Property sInsolvensverfahrensstatus As String
    Property sMandatsstatus As String
    Property sVerfahrensstatus As String
    Property sVorsteuerabzug As String
    Property sUnterakte As String
    Property clsInfoDatei As IInfoDatei
    Property sDezernat As String
    Property lFarbeAktennotiz As Integer
    Property bRSVDeckungszusage As Boolean
    Property dtHonorarvereinbarung As Date
    Property sDiktatzeichenErsteller As String
    ReadOnly Property sAktenkurzinfo As String
    Property bAktenSBVornameNachname As Boolean
    ReadOnly Property sAktensachbearbeiterBezeichnung As String
    Property sPasswort As String
    ''' <summary>
    ''' Typed Byte, so only 0 to 255 fit; assigning a larger Integer raises an OverflowException
    ''' under the default overflow checks.
    ''' </summary>
    Property yAkteMitPasswort As Byte
    ''' <summary>
    ''' Each of these five lists is a read-write property, so callers can swap the entire list
    ''' object as well as change its items.
    ''' </summary>
    Property Errors As List(Of IError)
    Property SachbearbeiterZurAkte As List(Of ISachbearbeiter)
    Property Aktenbeteiligte As List(Of IAktenBeteiligter)
    Property Wiedervorlagen As List(Of IWiedervorlage)
    Property UnterAkteAlteStruktur As List(Of IUnterAkteAlt)
End Interface
End Namespace
