/*
 * Draws an image element from the file path held in its Text, stretched into the element's
 * rectangle. A missing file or an unlisted extension draws nothing.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;

namespace galvolin.ui.wdm
{
  // =====================================================================
  // Metafile
  // =====================================================================
  class RepElementPicture : RepElemenetBaseClass
  {
    public RepElementPicture(RepElemenetBaseData elemData)
      : base(elemData)
    { }

    public override void PaintOn(Graphics g, bool screen)
    {
      if (System.IO.File.Exists(this.Text))
      {
        // The extension is lower-cased, so ".PNG" and ".png" are treated alike.
        string extension = Path.GetExtension(Text).ToLower();
        switch (extension)
        {
          case ".wmf":
            // Each paint opens the file and disposes the image afterwards, so the file is read
            // again on every paint.
            using (Metafile MetaF = new Metafile(this.Text))
              g.DrawImage(MetaF, Left, Top, Width, Height);
            break;
          case ".png":
          case ".jpg":
          case ".bmp":
            using (Bitmap bitM = new Bitmap(Text))
              g.DrawImage(bitM, Left, Top, Width, Height);
            break;
        }
      }
    }
  }
}
