''' <summary>
''' The delivery flags of Adresse.Zustellung under the names the e-dispatch
''' (Selvolio.Central.EVersand.CommunicationChannel) tests them by. Each is the AdressenClass.RAADRZUSTELLUNG bit,
''' so Zustellung And RMAZ_x can be compared with RMAZ_x.
''' </summary>
Public NotInheritable Class RMADRZUSTELLUNG
    Public Const RMAZ_MAIL As AdressenClass.RAADRZUSTELLUNG = AdressenClass.RAADRZUSTELLUNG.RAADRZUSTELLUNG_E_MAIL
    Public Const RMAZ_EBRIEF As AdressenClass.RAADRZUSTELLUNG = AdressenClass.RAADRZUSTELLUNG.RAADRZUSTELLUNG_E_BRIEF_VERSCHLUESSELT
    Public Const RMAZ_EBRIEF_ID As AdressenClass.RAADRZUSTELLUNG = AdressenClass.RAADRZUSTELLUNG.RAADRZUSTELLUNG_E_BRIEF_UNVERSCHLUESSELT
    Public Const RMAZ_WEBAKTE As AdressenClass.RAADRZUSTELLUNG = AdressenClass.RAADRZUSTELLUNG.RAADRZUSTELLUNG_WEB_AKTE
    Public Const RMAZ_BEA As AdressenClass.RAADRZUSTELLUNG = AdressenClass.RAADRZUSTELLUNG.RAADRZUSTELLUNG_BEA
    Public Const RMAZ_GOAPP As AdressenClass.RAADRZUSTELLUNG = AdressenClass.RAADRZUSTELLUNG.RAADRZUSTELLUNG_GO_APP
    Public Const RMAZ_OFFICEAPP As AdressenClass.RAADRZUSTELLUNG = AdressenClass.RAADRZUSTELLUNG.RAADRZUSTELLUNG_OFFICE_APP
    Public Const RMAZ_EMANDANTENAKTE As AdressenClass.RAADRZUSTELLUNG = AdressenClass.RAADRZUSTELLUNG.RAADRZUSTELLUNG_E_MANDATENAKTE
    Public Const RMAZ_OEMANDANTENAPP As AdressenClass.RAADRZUSTELLUNG = AdressenClass.RAADRZUSTELLUNG.RAADRZUSTELLUNG_OMA_APP
    Public Const RMAZ_MEINRECHTAPP As AdressenClass.RAADRZUSTELLUNG = AdressenClass.RAADRZUSTELLUNG.RAADRZUSTELLUNG_MEIN_RECHT_APP

    Private Sub New()
    End Sub
End Class
