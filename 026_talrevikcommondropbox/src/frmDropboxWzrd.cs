/*
 * A two-step wizard dialog. The first arrow click shows instructions and opens the stored URL in
 * the browser. The second calls the GetResult delegate, shows the text it returns and enables OK.
 * Cancel, OK and Escape close the dialog with Cancel, OK and Abort respectively.
 */
namespace talrevik.common.dropbox
{
  using galvolin.ui;
  using System;
  using System.Diagnostics;
  using System.Reflection;
  using System.Windows.Forms;
  
  public partial class frmDropboxWzrd : Form
  {
    /// <summary>
    /// Counts arrow clicks: 0 before the browser opens, 1 afterwards; it never goes past 1, and
    /// step 1 disables the arrow.
    /// </summary>
    private int _page;
    /// <summary>
    /// Must be assigned before the second arrow click, because it is invoked without a null check.
    /// </summary>
    public GetResultEvent GetResult;
    private string _url = string.Empty;

    public frmDropboxWzrd(string url)
    {
      this.InitializeComponent();
      this._url = url;
    }

    private void xpsAbschluss1_ButtonAbbruchClick(object sender, EventArgs e)
    {
      this.DialogResult = DialogResult.Cancel;
    }

    private void xpsAbschluss1_ButtonOKClick(object sender, EventArgs e)
    {
      this.DialogResult = DialogResult.OK;
    }

    private void frmDropboxWzrd_KeyDown(object sender, KeyEventArgs e)
    {
      if (e.KeyCode == Keys.Escape)
      {
        this.DialogResult = DialogResult.Abort;
      }
    }

    private void xpsAbschluss1_ButtonPfeilRechtsClick(object sender, EventArgs e)
    {
      switch (this._page)
      {
        case 0:
          this.lbInfo.Text = "Bitte melden Sie sich im Webbrowser an Ihrer Dropbox an und bestätigen\r\nSie auf der Folgeseite durch „Zulassen“, dass „ra cloudsync“ verwendet\r\nwerden darf.\r\n\r\nDanach bestätigen Sie bitte den Vorgang in diesem Dialog mit Klick auf „Weiter“.";
          this.xpsAbschluss1.Button(XPSAbschluss.btnIds.idPfeilRechts).Enabled = true;
          this.xpsAbschluss1.Button(XPSAbschluss.btnIds.idOK).Enabled = false;
          Process.Start(this._url);
          this._page++;
          break;

        case 1:
          this.lbInfo.Text = this.GetResult();
          this.xpsAbschluss1.Button(XPSAbschluss.btnIds.idPfeilRechts).Enabled = false;
          this.xpsAbschluss1.Button(XPSAbschluss.btnIds.idOK).Enabled = true;
          break;

        default:
          break;
      }
    }

    private void frmDropboxWzrd_Load(object sender, EventArgs e)
    {
      // Fills the $$Version$$ placeholder with the executing assembly's product version.
      lbAssemblyInfo.Text = lbAssemblyInfo.Text.Replace("$$Version$$", FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly().Location).ProductVersion);
    }

    public delegate string GetResultEvent();
  }
}
