/*
 * Shows a file as a fixed-height picture above a text label. Setting File checks the path on disk
 * and sets both the picture and the label; Text reads and writes the label directly rather than
 * the control's own caption.
 */
namespace SELVOLIO.SA.Controls
{
    using System;
    using System.Drawing;
    using System.IO;
    using System.Windows.Forms;

    using Util = SELVOLIO.SA.Core.Util;

    /// <summary>
    /// View of PreviewControl for files it cannot render: shows the file's name, size and date
    /// beside an information image (an exclamation image when the file is missing).
    /// </summary>
    public class UnknownFileViewer : UserControl
    {
        private PictureBox picImage;
        private Label lblInfo;
        private string _file = "";

        public UnknownFileViewer()
        {
            picImage = new PictureBox();
            picImage.Dock = DockStyle.Top;
            picImage.Height = 136;
            picImage.SizeMode = PictureBoxSizeMode.CenterImage;
            lblInfo = new Label();
            lblInfo.Dock = DockStyle.Fill;
            lblInfo.TextAlign = ContentAlignment.TopCenter;
            // The Fill label goes in first, so the picture added last takes its 136-pixel top
            // strip before the label fills what is left.
            Controls.Add(lblInfo);
            Controls.Add(picImage);
        }

        public string File
        {
            get { return _file; }
            set
            {
                _file = value ?? "";
                // An empty path never reaches FileInfo, whose constructor rejects an empty string;
                // a null value has already become "" here.
                var info = (_file.Length > 0) ? new FileInfo(_file) : null;
                if (info != null && info.Exists)
                {
                    picImage.Image = Properties.Resources.o_document_information_128x128;
                    Text = info.Name + "\r\n\r\n" + "Keine Vorschau für diesen Dateityp verfügbar." + "\r\n\r\n"
                        + Util.FormatBytes(info.Length) + ", geändert am " + info.LastWriteTime.ToString("dd.MM.yyyy HH:mm");
                }
                else
                {
                    // A non-empty path to a missing file shows the exclamation image and the path;
                    // "" clears both image and text.
                    picImage.Image = (_file.Length > 0) ? Properties.Resources.o_document_exclamation_128x128 : null;
                    Text = (_file.Length > 0) ? "Datei existiert nicht:" + "\r\n\r\n" + _file : "";
                }
            }
        }

        /// <summary>The text the viewer shows; File fills it in.</summary>
        public override string Text
        {
            get { return lblInfo.Text; }
            set { lblInfo.Text = value; }
        }
    }
}
