/*
 * User control that shows a text line above a thin progress bar, with a marquee activity indicator
 * beside it. Its child controls are not built in the constructor but by CreateControls. That
 * happens the first time the control becomes visible or on the first Progress call, and
 * _initialized prevents a second build. Each Progress method runs its changes through Invoke on a
 * child control, so they can be called from another thread. In them, -1 or null means leave that
 * value unchanged.
 */
using System;
using System.Windows.Forms;
using Infragistics.Win.UltraWinProgressBar;
using System.Drawing;
using Infragistics.Win.UltraActivityIndicator;
using Infragistics.Win;
using Infragistics.Win.Misc;
using System.Threading;

namespace SELVOLIO.SA.Core.UI
{
    public class UltraProgressBarEx : UserControl
    {
        private UltraPanel basePanel;
        private System.Windows.Forms.TableLayoutPanel tlpProgress;
        private UltraActivityIndicator ultraActivityIndicator;
        private UltraProgressBar progressBar1;
        private System.Windows.Forms.Label lblProgress;
        private System.Windows.Forms.ToolTip toolTip1;
        /// <summary>
        /// Set at the end of CreateControls; every entry point checks it before touching the child
        /// controls.
        /// </summary>
        private bool _initialized = false;
        /// <summary>
        /// Container created in InitializeComponent that owns toolTip1 and is disposed in Dispose.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        public UltraProgressBarEx()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Builds the children the first time the control is shown; base is called afterwards, so
        /// VisibleChanged handlers already find them.
        /// </summary>
        protected override void OnVisibleChanged(EventArgs e)
        {
            if (this.Visible & !_initialized )
            {
                CreateControls();
            }
            base.OnVisibleChanged(e);
        
        }
        /// <summary>
        /// Builds a bordered panel holding a two-by-two table: the label across the top row, and
        /// the progress bar and activity indicator side by side in the bottom row.
        /// </summary>
        private void CreateControls()
        {
            basePanel = new UltraPanel();
            tlpProgress = new System.Windows.Forms.TableLayoutPanel();
            ultraActivityIndicator = new UltraActivityIndicator();
            progressBar1 = new UltraProgressBar();
            lblProgress = new System.Windows.Forms.Label();

            // Layout is suspended while the controls are configured and resumed once, after all
            // are added.
            basePanel.ClientArea.SuspendLayout();
            basePanel.SuspendLayout();
            tlpProgress.SuspendLayout();
            this.SuspendLayout();
            // 
            // basePanel
            // 
            basePanel.Appearance.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            basePanel.Appearance.BorderColor = System.Drawing.Color.Silver;
            basePanel.BorderStyle = UIElementBorderStyle.Solid;
            basePanel.ClientArea.Controls.Add(tlpProgress);
            basePanel.Dock = System.Windows.Forms.DockStyle.Fill;
            basePanel.Location = new System.Drawing.Point(0, 0);
            basePanel.Name = "basePanel";
            basePanel.Size = new System.Drawing.Size(600, 28);
            basePanel.TabIndex = 0;
            // 
            // tlpProgress
            // 
            tlpProgress.ColumnCount = 2;
            // The bar gets 90 percent of the width and the indicator 10 percent; at 598 pixels
            // that is about 538 and 60.
            tlpProgress.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 90F));
            tlpProgress.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 10F));
            // Arguments are column then row: indicator at column 1 row 1, bar at column 0 row 1,
            // label at column 0 row 0.
            tlpProgress.Controls.Add(ultraActivityIndicator, 1, 1);
            tlpProgress.Controls.Add(progressBar1, 0, 1);
            tlpProgress.Controls.Add(lblProgress, 0, 0);
            tlpProgress.Dock = System.Windows.Forms.DockStyle.Fill;
            tlpProgress.Location = new System.Drawing.Point(0, 0);
            tlpProgress.Name = "tlpProgress";
            tlpProgress.RowCount = 2;
            // The top row takes all height left after the fixed 4-pixel bottom row, so with 26
            // pixels the label gets 22 and the bar and indicator are 4-pixel strips.
            tlpProgress.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            tlpProgress.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 4F));
            tlpProgress.Size = new System.Drawing.Size(598, 26);
            tlpProgress.TabIndex = 19;

            // 
            // ultraActivityIndicator
            // 
            ultraActivityIndicator.AnimationSpeed = 200;
            ultraActivityIndicator.Appearance.BackColor = System.Drawing.Color.White;
            ultraActivityIndicator.BorderStyle = UIElementBorderStyle.None;
            ultraActivityIndicator.CausesValidation = true;
            ultraActivityIndicator.Dock = System.Windows.Forms.DockStyle.Fill;
            ultraActivityIndicator.Location = new System.Drawing.Point(538, 22);
            ultraActivityIndicator.Margin = new System.Windows.Forms.Padding(0);
            ultraActivityIndicator.MarqueeMarkerWidth = 8;
            ultraActivityIndicator.Name = "ultraActivityIndicator";
            ultraActivityIndicator.Size = new System.Drawing.Size(60, 4);
            ultraActivityIndicator.TabIndex = 10010;
            ultraActivityIndicator.TabStop = true;
            ultraActivityIndicator.UseAppStyling = false;
            ultraActivityIndicator.UseFlatMode = DefaultableBoolean.True;
            ultraActivityIndicator.ViewStyle = ActivityIndicatorViewStyle.Marquee;

            //
            //progressbar1
            //
            progressBar1.Appearance.BackColor = System.Drawing.Color.White;
            progressBar1.BorderStyle = UIElementBorderStyle.None;
            progressBar1.Dock = System.Windows.Forms.DockStyle.Fill;
            progressBar1.FillAppearance.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(192)))), ((int)(((byte)(0)))));
            progressBar1.Location = new System.Drawing.Point(0, 22);
            progressBar1.Margin = new System.Windows.Forms.Padding(0);
            progressBar1.Name = "progressBar1";
            progressBar1.Size = new System.Drawing.Size(538, 4);
            progressBar1.TabIndex = 0;
            progressBar1.Text = "[Formatted]";
            progressBar1.TextVisible = false;
            progressBar1.UseAppStyling = false;
            progressBar1.UseFlatMode = DefaultableBoolean.True;
            progressBar1.UseOsThemes = DefaultableBoolean.False;
            // Initial value, kept until a Progress call passes a value other than -1.
            progressBar1.Value = 50;

            // 
            // lblProgress
            // 
            lblProgress.AutoEllipsis = true;
            lblProgress.BackColor = System.Drawing.Color.White;
            // Lets the label span both columns, over the bar and the indicator.
            tlpProgress.SetColumnSpan(lblProgress, 2);
            lblProgress.Dock = System.Windows.Forms.DockStyle.Fill;
            lblProgress.Font = new System.Drawing.Font("Segoe UI", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            lblProgress.Location = new System.Drawing.Point(0, 0);
            lblProgress.Margin = new System.Windows.Forms.Padding(0);
            lblProgress.Name = "lblProgress";
            lblProgress.Size = new System.Drawing.Size(598, 22);
            lblProgress.TabIndex = 1;
            // Initial label text, replaced by the first text passed to ProgressInit or
            // ProgressUpdate.
            lblProgress.Text = "<Progresstext>";
            lblProgress.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;

            // 
            // UltraProgressBarEx
            // 
            this.Controls.Add(basePanel);
            basePanel.ClientArea.ResumeLayout(false);
            basePanel.ResumeLayout(false);
            tlpProgress.ResumeLayout(false);
            this.ResumeLayout(false);

            // Set only after everything is added, so later calls skip the build.
            _initialized = true;
        }

        /// <summary>
        /// Sets range, value and label text in one step. The range changes only when both min and
        /// max differ from -1; a value of -1 and a null text leave those unchanged.
        /// </summary>
        public void ProgressInit(int min, int max, int value, string text, bool visible)
        {
            if (!_initialized)
            {
                CreateControls();
            }
           
            // Invoke runs the block on the thread that owns the progress bar's handle and waits
            // for it to finish.
            progressBar1.Invoke((System.Windows.Forms.MethodInvoker)(() =>
            {
                if (min != -1 && max != -1) { progressBar1.Minimum = min; progressBar1.Maximum = max; }
                if (value != -1) { progressBar1.Value = value; }
                if (text != null) { lblProgress.Text = text; }
                progressBar1.Refresh();
                this.Refresh();       
            }));
        }

        /// <summary>
        /// The overloads pass -1 for no value, null for no text, and a 50 ms pause when none is
        /// given.
        /// </summary>
        public void ProgressUpdate(int value, string text)
        {
            ProgressUpdate(value, text, 50);
        }

        public void ProgressUpdate(int value, int sleep)
        {
            ProgressUpdate(value, null, sleep);
        }

        public void ProgressUpdate(int value)
        {
            ProgressUpdate(value, null, 50);
        }

        public void ProgressUpdate(string text, int sleep)
        {
            ProgressUpdate(-1, text, sleep);
        }

        public void ProgressUpdate(string text)
        {
            ProgressUpdate(-1, text, 50);
        }


        /// <summary>
        /// Core update: value -1 keeps the bar, null keeps the label, and sleep is a pause in
        /// milliseconds after repainting.
        /// </summary>
        public void ProgressUpdate(int value, string text, int sleep)
        {
            if (!_initialized)
            {
                CreateControls();
            }
            progressBar1.Invoke((System.Windows.Forms.MethodInvoker)(() =>
                {
                    if (value != -1) progressBar1.Value = value;
                    if (text != null)
                    {
                        lblProgress.Text = text;
                        // The label ends with an ellipsis when the text is too long, so the
                        // tooltip carries the full text.
                        toolTip1.SetToolTip(lblProgress, text);
                    }
                    progressBar1.Refresh();
                    lblProgress.Refresh();
                    // The pause runs inside the invoked block, so it holds the UI thread and the
                    // waiting caller; the Refresh calls above paint the new state first.
                    if (sleep > 0) System.Threading.Thread.Sleep(sleep);
                }));
        }
       
        /// <summary>
        /// Starts the indicator only when both show and enabled are true. Otherwise it stops it and
        /// sets visibility to show, so show true with enabled false leaves a visible but stopped
        /// indicator.
        /// </summary>
        public void ProgressShowAnimation(bool show, bool enabled)
        {
            if (!_initialized)
            {
                CreateControls();
            }
           
            ultraActivityIndicator.Invoke((System.Windows.Forms.MethodInvoker)(() =>
                {
                    if (enabled & show)
                    {
                        ultraActivityIndicator.Visible = show;
                        ultraActivityIndicator.Start(true);
                    }
                    else
                    {
                        ultraActivityIndicator.Stop(true);
                        ultraActivityIndicator.Visible = show;
                    }
                }));
        }

        #region Component Designer generated code

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            // Disposes the components container, which owns toolTip1; base.Dispose then handles
            // the control itself and its child controls.
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }

            base.Dispose(disposing);
        }

        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.toolTip1 = new System.Windows.Forms.ToolTip(this.components);
            this.SuspendLayout();
            // 
            // UltraProgressBarEx
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.Name = "UltraProgressBarEx";
            this.Size = new System.Drawing.Size(600, 28);
            this.ResumeLayout(false);

        }
        #endregion
    }
}
