Namespace textauswahl.ui
Partial Class frmBearbeiten
    Inherits System.Windows.Forms.Form

    Friend WithEvents NNachnameToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NachnameToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents StraßeToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OrtToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TelefonUndFaxToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TAlleTelefonnummernOhneFaxToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FNurTelefonnummernToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HHomepageToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BankToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ABankNurNameOrtBLZToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BBankNurKontonummerToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DBankNurIBANToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GeburtsdatumOderHandelsregisternummerToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BGeburtsortOderRegistergerichtToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NStaatsangehörigkeitToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GeburtsnameUndVertreterverhältnisToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ANurVertretungsverhältnisToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BNurGeburtsnameToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AnredeToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AdresszusatzUndGgfVerteterToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents VorUndNachnameToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents XNachnameVornameToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents VNurVornameToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NNurNachnameToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NachnameToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents StraßeToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OrtToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TelefonUndFaxToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TAlleTelefonnummernOhneFaxToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FTelefaxnummernToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EEMailToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HHomepageToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BankToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ABankNurNameOrtBLZToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BBankNurKontonummerToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CBankNurBICToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DBankNurIBANToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GeburtsdatumOderHandelsregisternummerToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BGeburtsortOderRegistergerichtToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NStaatsangehörigkeitToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GeburtsnameUndVertretungsverhältnisToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ANurVertretungsverhältnisToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BNurGeburtsdatumToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AnredeToolStripMenuItem3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AdresszusatzUndGgfVertreterToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents VorUndNachnameToolStripMenuItem3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents XNachnameVornameToolStripMenuItem3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem10 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NNurNachnameToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NachnameToolStripMenuItem3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents StraßeToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OrtToolStripMenuItem3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TelefonUndFaxToolStripMenuItem3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TAlleTelefonnummernOhneFaxToolStripMenuItem3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FNurTelefaxnummerToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EEMailToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HHomepageToolStripMenuItem3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BankToolStripMenuItem3 As System.Windows.Forms.ToolStripMenuItem

End Class
End Namespace
