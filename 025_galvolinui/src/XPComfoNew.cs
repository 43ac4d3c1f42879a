/*
 * A combo box control with an edit button beside the list; the button, or a direct call, opens a
 * dialog for editing the entries behind the current mask. Setting Maske or MaskenDaten updates the
 * base mask and the button's visibility, then repaints. ShowEditDlg first raises EditClick so a
 * handler can take over, then copies the entries and strips a leading empty or "all" row. It
 * remembers one column of the selected row, shows the dialog, and after OK copies the entries back
 * and tries to reselect that row; Cancel raises EditCanceled. The button's Click calls
 * ShowEditDlg, passing the result of RA.ActiveUserMayDoThat.
 */
namespace galvolin.ui
{
    #region using

    using System;
    using System.Diagnostics;
    using System.ComponentModel;
    using System.Drawing;
    using System.Windows.Forms;
    using System.IO;
    using System.Web;

    using galvolin.common.contracts;

    using ra.data.mask;

    using talrevik.central.Core;
    #endregion using

    [DesignerCategory("galvolin.ui")]
    [ToolboxBitmap(typeof(UIGlobalVars), "galvolin.ui.Resources.XPComboCtl.bmp")]
    [Description("SELVOLIO NET ComboBox")]
    [DefaultProperty("Text")]
    [DefaultEvent("Click")]
    public class XPComfoNew : XPComfoBaseNew
    {
        /// <summary>
        /// Backing field for ShowEditButton; the MaskenDaten setter also uses it for the button's
        /// visibility, so the button stays hidden there unless ShowEditButton was set to true.
        /// </summary>
        private bool _show_edit_button = false;
        private IContainer components;

        public XPComfoNew()
        {
            InitializeComponent();
            // btnMaskEdit is not created in this class's InitializeComponent, so it comes from the
            // base class.
            btnMaskEdit.Click += new EventHandler(btnMaskEdit_Click);
        }

        /// <summary>
        /// Carries the XPComfoItem a change refers to.
        /// </summary>
        public class ItemChangedEventArgs : EventArgs
        {
            public XPComfoItem Item;
            public ItemChangedEventArgs(XPComfoItem item)
            {
                Item = item;
            }
        }

        /// <summary>
        /// Signature of EditClick; a handler that sets bUserEdit on the args stops the built-in
        /// dialog.
        /// </summary>
        public delegate void EventEditClick(object sender, EditClickEventArgs e);
        

        [Browsable(true)]
        [DefaultValue(XPMasken.None)]
        [Category("galvolin.ui")]
        [Description("Gibt zurück oder legt fest, welche Maske benutzt wird.")]
        new public XPMasken Maske
        {
            get { return base.Maske; }
            set 
            {
                base.Maske = value;
                // The button shows only for a real mask while _noEdit is false; Maske = None hides
                // it whatever _noEdit holds.
                btnMaskEdit.Visible = (value != XPMasken.None && !_noEdit);
                Refresh();
            }
        }

        [Browsable(true)]
        [DefaultValue("")]
        [Category("galvolin.ui")]
        new public string MaskenDaten
        {
            get { return getMaskenDaten(); }
            set
            {
                // Assigning data switches to FreieMaske and clears _noEdit. base.Maske is set
                // directly, so the Maske setter's visibility rule is bypassed and the button
                // follows _show_edit_button instead.
                base.MaskenDaten = value;
                _noEdit = false;
                base.Maske = XPMasken.FreieMaske;
                btnMaskEdit.Visible = _show_edit_button;
                Refresh();
            }
        }
        
        [Browsable(true)]
        [Category("galvolin.ui")]
        public event EventEditClick EditClick;

        [Browsable(true)]
        [Category("galvolin.ui")]
        public event System.EventHandler Loaded;

        [Browsable(true)]
        [Category("galvolin.ui")]
        public event System.EventHandler EditCanceled;


        [Browsable(true)]
        [Category("galvolin.ui")]
        new public void SetMaske(XPMasken xpmValue)
        {
            Maske = xpmValue;
        }
        [Browsable(true)]
        [Category("galvolin.ui")]
        new public void SetMaske(int iValue)
        {
            // The int is cast without a range check, so any value passes through to the Maske
            // setter.
            Maske = (XPMasken)iValue;
        }
        
        /// <summary>
        /// 1-based column in the tab-separated item text, used to reselect the old row after
        /// editing; 0 or less turns this off.
        /// </summary>
        [Browsable(true)]
        [Category("galvolin.ui")]
        public int AfterEditFindOldEntryInColNr { get; set; }

        [Browsable(true)]
        [Category("galvolin.ui")]
        public void ShowEditDlg(bool activeUserMayDoThat)
        {
            // Any exception inside is caught and dropped, so the method then simply returns.
            try
            {
                frmComfoEditNew frmComfoEdit;
                XPComboItems xpcmbItems = null;
                XPCombo Comfo;

                EditClickEventArgs args = new EditClickEventArgs();
                // Raised synchronously, before any mask data is copied.
                EventHelper.FireEvent(EditClick, this, args);
                // Wenn der User schon einen eigenen EditDlg hat, dann
                if (args.bUserEdit == true) return;

                frmComfoEdit = new frmComfoEditNew(activeUserMayDoThat);

                // For None nothing else happens, and the dialog created above is never shown.
                if (Maske > XPMasken.None)
                {
                    if (Maske != XPMasken.FreieMaske)
                    {
                        // A fresh XPCombo loads the entries of the named mask; for FreieMaske it
                        // gets this control's mask data instead.
                        Comfo = new XPCombo();
                        Comfo.Maske = Maske;
                        xpcmbItems = (XPComboItems)Comfo.Items.Clone();
                    }
                    else
                    {
                        Comfo = new XPCombo();
                        Comfo.Maske = XPMasken.FreieMaske;
                        Comfo.MaskenDaten = getMaskenDaten();
                        xpcmbItems = (XPComboItems)Comfo.Items.Clone();
                    }
                    if (xpcmbItems != null)
                    {
                        // A negative first column width makes CalculateWidth run on the clone.
                        if (xpcmbItems.Internal_arrWidth[0] < 0)
                            Comfo.CalculateWidth(xpcmbItems);
                        // The dialog edits the Mask returned by CopyTo; the clone serves only the
                        // width check.
                        Mask mask1 = CopyTo();
                        frmComfoEdit._comfo = mask1;
                        // Leading placeholder rows are removed so the dialog holds only real
                        // entries: an empty first row when ErsterEintragLeer, or a first row equal
                        // to ErsterEintragAlleText when ErsterEintragAlle.
                        if (ErsterEintragLeer)
                        {
                            if (frmComfoEdit._comfo.Items.Count > 0)
                            {
                                if (string.IsNullOrEmpty(frmComfoEdit._comfo.Items[0].ToString()))
                                {
                                    frmComfoEdit._comfo.Items.RemoveAt(0);
                                }
                            }
                        }
                        if (ErsterEintragAlle)
                        {
                            if (frmComfoEdit._comfo.Items.Count > 0)
                            {
                                if (!string.IsNullOrEmpty(frmComfoEdit._comfo.Items[0].ToString()) && frmComfoEdit._comfo.Items[0].ToString() == ErsterEintragAlleText)
                                {
                                    frmComfoEdit._comfo.Items.RemoveAt(0);
                                }
                            }
                        }
                        string strFind = null; // Das Feld, nach dem wir nach der Rückkehr suchen
                        // Example: selected text "12\tRed" with column 2 gives strFind "Red"; a
                        // column past the last field throws, is swallowed, and leaves strFind
                        // null.
                        try
                        {
                            if (null != SelectedItem && AfterEditFindOldEntryInColNr > 0)
                                strFind = ((XPComfoItem)SelectedItem).Text.Split('\t')[AfterEditFindOldEntryInColNr-1];
                        }
                        catch
                        {
                        }
                        
                        // On OK for a named mask, the shared Mask is reloaded and copied back,
                        // then the row holding strFind in that column is searched from index 0 and
                        // selected.
                        if (frmComfoEdit.ShowDialog(Parent) == DialogResult.OK)
                        {
                            if (Maske != XPMasken.FreieMaske)
                            {
                                Mask.ReloadMaske();
                                CopyFrom(Mask);
                                if (!string.IsNullOrEmpty(strFind) && AfterEditFindOldEntryInColNr > 0)
                                {
                                    this.SelectedIndex = FindStringCol(0, strFind, AfterEditFindOldEntryInColNr - 1);
                                }
                            }
                            else
                            {
                                // For FreieMaske the edited mask1 is copied back, the default
                                // selection restored and Loaded raised.
                                CopyFrom(mask1);
                                setDefaultSelection(true);
                                EventHelper.FireEvent(Loaded, this, new System.EventArgs());
                            }
                        }
                        else
                        {
                            // Cancel uses FireAndForgetEvent rather than FireEvent.
                            EventHelper.FireAndForgetEvent(EditCanceled, this, new System.EventArgs());
                        }
                    }
                }
            }
            catch
            {
            }
        }

        private void btnMaskEdit_Click(object sender, EventArgs e)
        {
            // Closes the dropdown before the modal dialog opens.
            DroppedDown = false;
            ShowEditDlg(RA.ActiveUserMayDoThat());
        }

        [Browsable(false)]
        [Category("galvolin.ui")]
        [Description("Legt fest, ob der Bearbeiten Knopf sichtbar ist.")]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Obsolete("Keine Wirkung, bitte bei Gelegenheit aus dem Formulardesigner-File entfernen")]
        public bool ShowEditButton
        {
            get
            {
                return _show_edit_button;
            }
            set
            {
                // Sets the button's visibility directly, whatever the current mask.
                _show_edit_button = value;
                btnMaskEdit.Visible = value;
                Refresh();
            }
        }

        [DefaultValue(true)]
        public bool TabStopButton
        {
            get
            {
                // Passes through to the edit button's own TabStop.
                return (this.btnMaskEdit.TabStop);
            }
            set
            {
                this.btnMaskEdit.TabStop = value;
            }
        }
        #region versioninfo

        //Überschreibt das Info-Fenster aus XPCombo!
        internal override void ShowVersionInfo()
        {
            String infoTxt;

            // The format strings carry the labels, so 3 columns yields "\nCols=3" and 0 items
            // "\nCount=0".
            infoTxt = "Maske=" + _sEnum + _sFilename +
                      "\nZiffernwahl=" + this._withNumSelect + this._iCols.ToString("\nCols=0") + this.Items.Count.ToString("\nCount=0") +
                      " \n" + RA.PoolPath;
            // Appends the product version of the assembly containing this control.
            infoTxt = infoTxt + "\nui-Version=" + FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location).ProductVersion;
            System.Windows.Forms.MessageBox.Show(this, infoTxt, ".Net " + "XPComfoNew", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information);
        }
        #endregion versioninfo

        protected override void Dispose(bool disposing)
        {
            // Only the components container is disposed here; everything else goes to the base
            // Dispose.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Sets a zero margin and a 169 by 20 default size while layout is suspended.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(XPComfoNew));
            this.SuspendLayout();
            // 
            // XPComfoNew
            // 
            this.Margin = new System.Windows.Forms.Padding(0);
            this.Size = new System.Drawing.Size(169, 20);
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
