using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

using talrevik.central.Core;

namespace galvolin.ui
{
    public partial class XPComfo : System.Windows.Forms.UserControl
	{
		private System.ComponentModel.IContainer components = null;
		private XPComfoBase xpComfoBase;
		public galvolin.ui.ComfoBtnEdit.BtnEdit btnMaskEdit;

	    public XPComfo()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();
		}

		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{   
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Component Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(XPComfo));
            this.btnMaskEdit = new galvolin.ui.ComfoBtnEdit.BtnEdit();
            this.xpComfoBase = new XPComfoBase();
            this.SuspendLayout();
            // 
            // btnMaskEdit
            // 
            this.btnMaskEdit.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.btnMaskEdit.BackColor = System.Drawing.SystemColors.Control;
            this.btnMaskEdit.CausesValidation = false;
            this.btnMaskEdit.Font = new System.Drawing.Font("Microsoft Sans Serif", 7.5F);
            this.btnMaskEdit.Image = ((System.Drawing.Image)(resources.GetObject("btnMaskEdit.Image")));
            this.btnMaskEdit.Location = new System.Drawing.Point(131, 0);
            this.btnMaskEdit.Margin = new System.Windows.Forms.Padding(0);
            this.btnMaskEdit.Name = "btnMaskEdit";
            this.btnMaskEdit.Size = new System.Drawing.Size(22, 22);
            this.btnMaskEdit.TabIndex = 1;
            this.btnMaskEdit.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText;
            this.btnMaskEdit.UseVisualStyleBackColor = true;
            this.btnMaskEdit.Visible = false;
            this.btnMaskEdit.Click += new System.EventHandler(this.btnMaskEdit_Click);
            // 
            // xpComfoBase
            // 
            this.xpComfoBase.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            ((System.Windows.Forms.ComboBox)this.xpComfoBase).DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable;
            this.xpComfoBase.Location = new System.Drawing.Point(0, 0);
            this.xpComfoBase.Name = "xpComfoBase";
            this.xpComfoBase.NoDel = false;
            this.xpComfoBase.NoEdit = false;
            this.xpComfoBase.NoInsert = false;
            this.xpComfoBase.NoMove = false;
            this.xpComfoBase.Size = new System.Drawing.Size(130, 21);
            this.xpComfoBase.TabIndex = 0;
            this.xpComfoBase.ItemCheckedChanged += new XPComfoBase.XPComfoItemEvent(this.xpComfoBase_ItemCheckedChanged);
            this.xpComfoBase.DrawItem += new System.Windows.Forms.DrawItemEventHandler(this.xpComfoBase_DrawItem);
            this.xpComfoBase.DropDown += new System.EventHandler(this.xpComfoBase_DropDown);
            this.xpComfoBase.SelectedIndexChanged += new System.EventHandler(this.xpComfoBase_SelectedIndexChanged);
            this.xpComfoBase.DropDownClosed += new System.EventHandler(this.xpComfoBase_DropDownClosed);
            this.xpComfoBase.FontChanged += new System.EventHandler(this.xpComfoBase_FontChanged);
            this.xpComfoBase.SizeChanged += new System.EventHandler(this.xpComfoBase_SizeChanged);
            this.xpComfoBase.TextChanged += new System.EventHandler(this.xpComfoBase_TextChanged);
            this.xpComfoBase.MouseDown += new System.Windows.Forms.MouseEventHandler(this.xpComfoBase_MouseDown);
            // 
            // XPComfo
            // 
            this.Controls.Add(this.btnMaskEdit);
            this.Controls.Add(this.xpComfoBase);
            this.Name = "XPComfo";
            this.Size = new System.Drawing.Size(152, 21);
            this.VisibleChanged += new System.EventHandler(this.XPComfo_VisibleChanged);
            this.ResumeLayout(false);
		}
		#endregion
	}
}
