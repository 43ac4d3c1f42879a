Namespace textauswahl.ui
Partial Class frmBearbeiten
    Inherits System.Windows.Forms.Form

    Friend WithEvents RechenanweisungSubtraktionToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RechenanweisungMultiplikationToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RechenanweisungDivisionErgebnisGerundetToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RechenanweisungDivisionErgebnisUngerundetToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents StammdatenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AllgemeineAktendatenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Auftraggeber1BeteiligterToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BevollmächtigterAdressnummer1ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Gegner13BeteiligterToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BevollmächtigterToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Betreffzeile1AusKorrespondenzadresseToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Betreffzeile2AusKorrespondenzadresseToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Betreffzeile3AusKorrespondenzadresseToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AktenkurzbezeichnungToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AktenkurzbezeichnungGedrehtToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AktennummerToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AktenlangbezeichnungToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem6 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AnzahlAuftraggeberToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GegenstandswertToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AktennummerMitAktensachbearbeiterReferatUndAktenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AktensachbearbeiterToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents DatumToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DiktatzeichenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem7 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents BBlockBeginnenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BBlockBeendenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NummerierunginnerhalbBlockToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AnredeToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AdresszusatzUndGgfVertreterToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents VorUndNachnameToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents XNachnameVornameToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents VNurVornameToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NNurNachnameToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NachnameToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem9 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OrtToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TelefonUndFaxToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TAlleTelefonnummernOhneFaxToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FNurTelefaxnummernToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EEMailToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HHomepageToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BankToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ABankNurNameOrtBLZToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BBankNurKontonummerToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CBankNurBICToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DBankNurIBANToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GeburtsdatumOderHandelsregisternummerToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BGeburtsortOderRegistergerichtToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NStaatsangehörigkeitToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GeburtsnameUndVertretungsverhältnisToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ANurVertretungsverhältnisToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BNurGeburtsnameToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AnredeToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AdresszusatzUndGgfVertreterToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents VorUndNachnameToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents XNachnameVornameToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents VVornameToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
End Class
End Namespace
