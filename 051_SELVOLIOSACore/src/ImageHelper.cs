/*
 * Static GDI+ helpers that draw text, bullets, frames and overlays onto images, recolour them
 * through colour matrices, scale them into thumbnails, load photos upright from their Exif
 * orientation and capture the screen. Every method is self-contained and shares no state; each one
 * opens its own Graphics on the target bitmap, sets smoothing or interpolation, and draws. Methods
 * taking an existing Image mostly draw into it in place and return it or nothing, while Colorize,
 * MakeGrayscale, the thumbnail and bullet methods build and return a new bitmap. Most drawing
 * methods catch every exception, so a failed draw leaves the image as it was or partly drawn and
 * reports nothing.
 */
using System;
using System.Linq;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.IO;
using System.Windows.Forms;

namespace SELVOLIO.SA.Core
{
    /// <summary>
    /// Stateless collection of static methods; the TEST_ region holds drawing routines kept apart
    /// from the ones in regular use.
    /// </summary>
    public class ImageHelper
    {

        #region Methoden mit Test-Status

        /// <summary>
        /// Draws text as a filled, outlined vector path at the top-left corner, reusing the
        /// caller's font family, style and size; an empty text or null image returns without
        /// drawing.
        /// </summary>
        public static void TEST_AddText(Image image, Font font, string text, Color color, Color borderColor)
        {
            #region Parameterprüfung

            if (string.IsNullOrEmpty(text) || image == null)
                return;

            #endregion

            try
            {
                using (Graphics g = Graphics.FromImage(image))
                {
                    Point point;
                    SizeF textSize = g.MeasureString(text, font, int.MaxValue); ;
                    GraphicsPath path = new GraphicsPath();
                    StringFormat format = new StringFormat();
                    format.Alignment = StringAlignment.Near;
                    format.LineAlignment = StringAlignment.Near;

                    // The path origin sits one pixel up and left of the corner, so the glyphs
                    // start slightly closer to the image edge.
                    point = new Point(-1, -1);

                    //add the text to the path in preparation
                    path.AddString(text, font.FontFamily, (int)font.Style, font.Size, point, format);

                    g.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias;

                    // Fill comes before the outline so the thin 0.5 pen border stays visible on
                    // top of the fill.
                    g.FillPath(new SolidBrush(color), path);
                    g.DrawPath(new Pen(borderColor, 0.5f), path);
                }
            }
            catch { }
        }

        /// <summary>
        /// Draws a light grey disc at the top-left corner with the number centred in it, sizing the
        /// disc from the measured text.
        /// </summary>
        public static void TEST_AddNumberCircle(Image image, Font font, int number, Color textColor)
        {
            #region Parameterprüfung

            if (image == null)
                return;

            #endregion

            number = 88;

            PointF textPoint;
            SizeF textSize = SizeF.Empty;
            PointF midPoint = PointF.Empty;
            string text = number.ToString();
            float circleSize = 0f;

            try
            {
                using (Graphics g = Graphics.FromImage(image))
                {
                    g.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.HighQualityBilinear;
                    g.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAlias;
                    g.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias;

                    textSize = g.MeasureString(text, font);
                    midPoint = GetMidPointOffset(g, font, text);

                    // The disc diameter is twice the larger half-extent of the text; with a
                    // midpoint of (12, 8) it is 24, and the text is placed at (12 - 12 + 1, 12 -
                    // 8) = (1, 4) so its centre meets the disc centre.
                    circleSize = Math.Max(midPoint.X, midPoint.Y) * 2;
                    textPoint = new PointF((circleSize / 2) - midPoint.X + 1, (circleSize / 2) - midPoint.Y);

                    //ein Pixel vor Bildrand -> Kreis wird an der Kante abgeschnitten
                    circleSize += 1f;

                    g.FillEllipse(Brushes.LightGray, 0, 0, circleSize, circleSize);
                    g.DrawEllipse(Pens.Gray, 0, 0, circleSize, circleSize);

                    g.DrawString(text, font, new SolidBrush(textColor), textPoint);
                }
            }
            catch { }
        }

        /// <summary>
        /// Writes a very large bold Tahoma text from the top-left corner, with fill and outline
        /// colours sharing the given alpha so the text can be translucent.
        /// </summary>
        public static void TEST_AddPriority(Image image, string text, int alpha)
        {
            #region Parameterprüfung

            if (image == null)
                return;

            #endregion

            try
            {
                using (Graphics g = Graphics.FromImage(image))
                {
                    Point point;
                    float fontSize = 800;
                    // Color.FromArgb throws for an alpha outside 0 to 255; the catch below
                    // swallows that and nothing is drawn.
                    Color color = Color.FromArgb(alpha, 255, 128, 128);
                    Color colorPen = Color.FromArgb(alpha, 223, 96, 96);

                    Font f = new Font("Tahoma", fontSize, FontStyle.Bold);
                    SizeF textSize = g.MeasureString(text, f, int.MaxValue); ;
                    GraphicsPath path = new GraphicsPath();
                    StringFormat format = new StringFormat();
                    format.Alignment = StringAlignment.Near;
                    format.LineAlignment = StringAlignment.Near;

                    point = new Point(0, 0);

                    //add the text to the path in preparation
                    path.AddString(text, f.FontFamily, (int)FontStyle.Bold, fontSize, point, format);

                    g.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias;

                    g.FillPath(new SolidBrush(color), path);

                    // A 10-unit pen gives the 800-point glyphs a visible darker rim around the
                    // fill.
                    g.DrawPath(new Pen(colorPen, 10), path);
                }
            }
            catch { }
        }

        #endregion

        #region Methoden ohne Test-Status

        /// <summary>
        /// Writes text in bold 64-point Tahoma into the top-right corner as a filled and outlined
        /// path; empty text or a null image leaves the image untouched.
        /// </summary>
        public static void AddTimeStamp(Image image, string text, Color color, Color borderColor)
        {
            #region Parameterprüfung

            if (string.IsNullOrEmpty(text) || image == null)
                return;

            #endregion

            try
            {
                using (Graphics g = Graphics.FromImage(image))
                {
                    Point point;
                    float fontSize = 64;
                    Font font = new Font("Tahoma", fontSize, FontStyle.Bold);
                    SizeF textSize = g.MeasureString(text, font, int.MaxValue);
                    GraphicsPath path = new GraphicsPath();
                    StringFormat format = new StringFormat();
                    // Far alignment makes the anchor point the right end of the text, so the text
                    // ends 32 pixels from the right edge and starts 32 pixels below the top.
                    format.Alignment = StringAlignment.Far;
                    format.LineAlignment = StringAlignment.Near;

                    point = new Point(image.Width - 32, 32);

                    //add the text to the path in preparation
                    path.AddString(text, font.FontFamily, (int)FontStyle.Bold, fontSize, point, format);

                    g.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias;

                    g.FillPath(new SolidBrush(color), path);
                    g.DrawPath(new Pen(borderColor, 0.5f), path);
                }
            }
            catch { }
        }

        /// <summary>
        /// Writes text once along the image's top-left to bottom-right diagonal, using the largest
        /// bold Tahoma size from 200 down that fits the image.
        /// </summary>
        public static void AddWaterMark(Image image, string text, Color color)
        {
            #region Parameterprüfung

            if (string.IsNullOrEmpty(text) || image == null)
                return;

            #endregion

            try
            {
                using (Graphics g = Graphics.FromImage(image))
                {
                    Font font = new Font("Tahoma", 40);

                    double aspectRatio = (double)image.Height / (double)image.Width;
                    // The angle of the diagonal in degrees; for a 400 x 300 image atan(0.75) gives
                    // about 36.87 degrees.
                    double rotationAngle = Math.Atan(aspectRatio) * (180 / Math.PI);
                    // Half the diagonal, i.e. the distance from the corner to the image centre;
                    // 400 x 300 gives sqrt(250000) / 2 = 250.
                    double diagonalLength = Math.Sqrt(image.Height * image.Height + image.Width * image.Width) / 2d;

                    // Sizes are tried from 200 downward and the loop stops at the first that fits;
                    // if none fits, the font is left at size 1 from the last pass.
                    for (int i = 200; i > 0; i--)
                    {
                        font = new Font("Tahoma", i, FontStyle.Bold);
                        SizeF stringSize = g.MeasureString(text, font, int.MaxValue);

                        double sin = Math.Sin(rotationAngle * (Math.PI / 180));
                        double cos = Math.Cos(rotationAngle * (Math.PI / 180));
                        double widthSin = sin * stringSize.Width;
                        double heightCos = cos * stringSize.Height;
                        double heightSin = sin * stringSize.Height;
                        double widthCos = cos * stringSize.Width;

                        // The rotated text's bounding box must fit inside the image. At 36.87
                        // degrees (sin 0.6, cos 0.8) a 300 x 50 text needs 180 + 40 = 220 < 300
                        // high and 30 + 240 = 270 < 400 wide, so it fits.
                        if (widthSin + heightCos < image.Height && heightSin + widthCos < image.Width)
                        {
                            break;
                        }
                    }

                    StringFormat stringFormat = new StringFormat();
                    stringFormat.Alignment = StringAlignment.Center;
                    stringFormat.LineAlignment = StringAlignment.Center;

                    g.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias;

                    // After rotating the coordinate system by the diagonal angle, the point
                    // (half-diagonal, 0) lies at the image centre: 250 rotated by 36.87 degrees is
                    // (200, 150) for a 400 x 300 image.
                    g.RotateTransform((float)rotationAngle);

                    // Centre alignment on both axes puts the middle of the text on that point.
                    g.DrawString(text, font, new SolidBrush(color), new Point((int)diagonalLength, 0), stringFormat);
                }
            }
            catch { }
        }

        /// <summary>
        /// Returns a new bitmap of the same size in which every pixel takes the target colour and
        /// keeps its own alpha; a null image returns null.
        /// </summary>
        public static Image Colorize(Image image, Color toColor)
        {
            #region Parameterprüfung

            if (image == null)
                return null;

            #endregion

            // The source image is not modified; the caller owns and must dispose the returned
            // bitmap.
            Image result = new Bitmap(image.Width, image.Height);

            ImageAttributes ia = new ImageAttributes();

            float r = (float)(toColor.R) / 255;
            float g = (float)(toColor.G) / 255;
            float b = (float)(toColor.B) / 255;

            using (Graphics graphics = Graphics.FromImage(result))
            {
                // The first three rows are all zero, so the source red, green and blue are
                // discarded; the alpha row passes alpha through, and the last row adds the target
                // colour scaled to 0..1 to every pixel.
                ColorMatrix matrix = new ColorMatrix(new float[][]{
                                    new float[5], 
                                    new float[5],  
                                    new float[5],
                                    new float[]{0.0f,0.0f,0.0f,1.0f,0.0f},                   
                                    new float[]{r,g,b,0.0f,1.0f}
                                    });

                ia.SetColorMatrix(matrix);

                graphics.DrawImage(image,
                                   new Rectangle(0, 0, image.Width, image.Height),
                                   0, 0, image.Width, image.Height,
                                   GraphicsUnit.Pixel, ia);
            }

            return result;
        }

        /// <summary>
        /// This method accepts two images and outputs a 64x32 composite image.
        /// </summary>
        public static Image CreateMultiImage_64x32(Image leftImage, Image rightImage)
        {
            Size Size = new Size(64, 32);

            Color BackgroundColor = Color.Transparent;

            Image OutputImage = new Bitmap(Size.Width, Size.Height, PixelFormat.Format32bppArgb);

            using (Graphics gfx = Graphics.FromImage(OutputImage))
            using (SolidBrush brush = new SolidBrush(BackgroundColor))
            {
                gfx.FillRectangle(brush, 0, 0, OutputImage.Size.Width, OutputImage.Size.Height);
            }

            // A null left image leaves the left 32 x 32 square transparent.
            if (leftImage != null)
            {
                // Draw the new image onto the old image
                Graphics.FromImage(OutputImage).DrawImage(leftImage, 0, 0, 32, 32);
            }

            // The right image is scaled to 32 x 32 and drawn starting at column 33; a null right
            // image leaves that side transparent.
            if (rightImage != null)
            {
                // Draw the new image onto the old image
                Graphics.FromImage(OutputImage).DrawImage(rightImage, 33, 0, 32, 32);
            }

            return OutputImage;
        }

        /// <summary>
        /// Builds a new transparent bitmap of the given size holding a filled, bordered ellipse
        /// with the text centred in it.
        /// </summary>
        public static Image CreateBulletImage(Size size, string text, Font font, Color foreColor, Color backColor, Color borderColor, int alpha)
        {
            Bitmap image = new Bitmap(size.Width, size.Height, PixelFormat.Format32bppArgb);

            using (Graphics g = Graphics.FromImage(image))
            {
                SizeF textSize = g.MeasureString(text, font);

                // The text box is one pixel taller than the bitmap, which moves the vertically
                // centred text half a pixel lower.
                Rectangle rectangle = new Rectangle(0, 0, size.Width, size.Height + 1); ;
                // Shrinking the ellipse by the 1.5 pen width keeps its outline inside the bitmap
                // instead of being cut off at the right and bottom.
                RectangleF ellipseRectangle = new RectangleF(0, 0, size.Width - 1.5F, size.Height - 1.5F);

                g.Clear(Color.Transparent);
                g.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.HighQualityBilinear;
                g.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAlias;
                g.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias;

                using (Brush brush = new SolidBrush(backColor))
                {
                    g.FillEllipse(brush, ellipseRectangle);
                }

                using (Pen pen = new Pen(borderColor, 1.5F))
                {
                    g.DrawEllipse(pen, ellipseRectangle);
                }

                using (Brush brush = new SolidBrush(foreColor))
                {
                    // NoWrap and NoClip keep the text on one line and let it run past the box
                    // instead of being wrapped or cut.
                    StringFormat sf = new StringFormat()
                    {
                        Alignment = StringAlignment.Center,
                        LineAlignment = StringAlignment.Center,
                        FormatFlags = StringFormatFlags.NoWrap | StringFormatFlags.NoClip
                    };

                    g.DrawString(text, font, brush, rectangle, sf);
                }
            }

            return image;
        }

        /// <summary>
        /// Builds a new 32-bit ARGB bitmap filled with a colour, optionally with a frame;
        /// Color.Empty gives a transparent bitmap marked with a red diagonal cross.
        /// </summary>
        public static Image CreateBaseImage(Size size, Color color, bool drawFrame)
        {
            // Color.Empty falls back to transparent so the fill and the frame colour below still
            // get a usable colour.
            Color clr = color == Color.Empty ? Color.Transparent : color;

            Image image = new Bitmap(size.Width, size.Height, PixelFormat.Format32bppArgb);

            using (Graphics g = Graphics.FromImage(image))
            {
                g.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias;
                g.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.High;

                using (SolidBrush brush = new SolidBrush(clr))
                {
                    // Draw background
                    g.FillRectangle(brush, 0, 0, image.Size.Width, image.Size.Height);

                    if (color == Color.Empty)
                    {
                        // Draw cross
                        g.DrawLine(Pens.Red, 0, 0, image.Size.Width, image.Size.Height);
                        g.DrawLine(Pens.Red, 0, image.Size.Height, image.Size.Width, 0);
                    }

                    if (drawFrame)
                    {
                        // Draw frame
                        using (Pen pen = new Pen(ColorHelper.Darken(clr, 33), 2))
                        {
                            // With a 2-pixel pen centred on the rectangle, inset 1 and shrunk by
                            // 3, the frame stays inside the bitmap.
                            g.DrawRectangle(pen, 1, 1, image.Size.Width - 3, image.Size.Height - 3);
                        }
                    }
                }
            }

            return image;
        }

        [Obsolete("Bitte die Funktion 'CreateBaseImage' verwenden")]
        public static Image CreateColorImage(Color color, Size size)
        {
            return CreateBaseImage(size, color, true);
        }

        /// <summary>
        /// Draws a bullet image into the base image so its bottom-right corner lands at (32, 32)
        /// and returns the same base instance it modified.
        /// </summary>
        public static Image CreateImageWithOverlayBullet(Image baseImage, Size size, string text, Font font, Color foreColor, Color backColor, Color borderColor, int alpha)
        {

            // Bild mit Kreis mit Text erzeugen
            Image ovlImage = CreateBulletImage(size, text, font, foreColor, backColor, borderColor, alpha);

            // Image ovlImage auf Image image zeichnen
            Graphics graphic = Graphics.FromImage(baseImage);
            // The offset 32 - size places the bullet in the bottom-right of a 32 x 32 area; a 12 x
            // 12 bullet lands at (20, 20).
            graphic.DrawImage(ovlImage, 32 - size.Width, 32 - size.Height, size.Width, size.Height);

            return baseImage;
        }

        /// <summary>
        /// Draws the overlay at its own size at the given location into the base image and returns
        /// that same base instance.
        /// </summary>
        public static Image CreateImageWithOverlayImage(Image baseImage, Image ovlImage, Point location)
        {
            #region Parameter-Prüfung

            // A missing base gives null; a missing overlay returns the base untouched.
            if (baseImage == null)
                return null;

            if (ovlImage == null)
                return baseImage;

            #endregion

            Size ovlSize = ovlImage.Size;

            // Image ovlImage auf Image image zeichnen
            Graphics graphic = Graphics.FromImage(baseImage);
            graphic.DrawImage(ovlImage, location.X, location.Y, ovlSize.Width, ovlSize.Height);

            return baseImage;
        }

        /// <summary>
        /// Each output channel becomes 0.299 R + 0.587 G + 0.114 B; the weights sum to 1, so white
        /// stays white and alpha is unchanged.
        /// </summary>
        public static ColorMatrix GetGrayColorMatrix()
        {
            ColorMatrix cmg = new ColorMatrix(new float[][] {
                                                    new float[] { 0.299F, 0.299F, 0.299F, 0,0},
                                                    new float[] { 0.587F, 0.587F, 0.587F, 0, 0 },
                                                    new float[] { 0.114F, 0.114F, 0.114F, 0, 0},
                                                    new float[] { 0, 0, 0, 1, 0},
                                                    new float[] { 0, 0, 0, 0, 1}
                                                    });
            return cmg;
        }

        /// <summary>
        /// Scales straight to the requested size without keeping the aspect ratio, so a
        /// non-matching source is stretched; the null callback and IntPtr.Zero are the arguments
        /// GetThumbnailImage expects when no abort callback is used.
        /// </summary>
        public static Image GetThumbnailFromImage(Image image, Size size)
        {
            return image.GetThumbnailImage(size.Width, size.Height, null, System.IntPtr.Zero);
        }

        /// <summary>
        /// Letterboxes the image into a transparent bitmap of exactly the requested size, scaling
        /// by the smaller ratio and centring along the other axis; any exception yields null.
        /// </summary>
        public static Image GetThumbnailFromImage_OLD(Image image, Size size)
        {
            Bitmap thumb = null;
            int origWidth = image.Width;
            int origHeight = image.Height;
            int origX = 0;
            int origY = 0;
            int desX = 0;
            int desY = 0;
            int desWidth = 0;
            int desHeight = 0;
            float scale = 0;
            float scaleW = 0;
            float scaleH = 0;

            try
            {
                scaleW = ((float)size.Width / (float)origWidth);
                scaleH = ((float)size.Height / (float)origHeight);

                // The smaller ratio decides. A 200 x 100 image into 64 x 64 gives scaleW 0.32 and
                // scaleH 0.64, so scale is 0.32, desY = (64 - 32) / 2 = 16, and the image is drawn
                // as 64 x 32 centred vertically.
                if (scaleH < scaleW)
                {
                    scale = scaleH;
                    desX = System.Convert.ToInt16(((size.Width - (origWidth * scale)) / 2));
                }
                else
                {
                    scale = scaleW;
                    desY = System.Convert.ToInt16(((size.Height - (origHeight * scale)) / 2));
                }

                desWidth = (int)(origWidth * scale);
                desHeight = (int)(origHeight * scale);

                thumb = new Bitmap(size.Width, size.Height, PixelFormat.Format32bppArgb);
                // Copying the source DPI keeps the thumbnail's physical size consistent with the
                // source when it is drawn by resolution.
                thumb.SetResolution(image.HorizontalResolution, image.VerticalResolution);
                Graphics g = Graphics.FromImage(thumb);
                g.Clear(Color.Transparent);
                g.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.HighQualityBicubic;
                g.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.HighQuality;
                g.CompositingQuality = System.Drawing.Drawing2D.CompositingQuality.HighQuality;
                g.DrawImage(image, new Rectangle(desX, desY, desWidth, desHeight), new Rectangle(origX, origY, origWidth, origHeight), GraphicsUnit.Pixel);
                g.Dispose();
            }
            catch { return null; }

            return thumb;
        }

        /// <summary>
        /// Scales so the longer side equals maxSize, keeping the aspect ratio, and returns a bitmap
        /// exactly the size of the scaled image; any exception yields null.
        /// </summary>
        public static Image GetThumbnailFromImage(Image image, int maxSize)
        {
            Bitmap thumb = null;
            int origWidth = image.Width;
            int origHeight = image.Height;
            int origX = 0;
            int origY = 0;
            int desX = 0;
            int desY = 0;
            int desWidth = 0;
            int desHeight = 0;
            float scale = 0;
            float scaleW = 0;
            float scaleH = 0;

            try
            {
                scaleW = ((float)maxSize / (float)origWidth);
                scaleH = ((float)maxSize / (float)origHeight);

                // A 200 x 100 image with maxSize 64 gives scale 0.32 and a 64 x 32 result drawn at
                // the origin.
                if (scaleH < scaleW)
                {
                    scale = scaleH;
                    desX = System.Convert.ToInt16(((maxSize - (origWidth * scale)) / 2));
                }
                else
                {
                    scale = scaleW;
                    desY = System.Convert.ToInt16(((maxSize - (origHeight * scale)) / 2));
                }

                desWidth = (int)(origWidth * scale);
                desHeight = (int)(origHeight * scale);

                thumb = new Bitmap(desWidth, desHeight, PixelFormat.Format32bppArgb);
                thumb.SetResolution(image.HorizontalResolution, image.VerticalResolution);
                Graphics g = Graphics.FromImage(thumb);
                g.Clear(Color.Transparent);
                g.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.HighQualityBicubic;
                g.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.HighQuality;
                g.CompositingQuality = System.Drawing.Drawing2D.CompositingQuality.HighQuality;
                g.DrawImage(image, new Rectangle(0, 0, desWidth, desHeight), new Rectangle(origX, origY, origWidth, origHeight), GraphicsUnit.Pixel);
                g.Dispose();
            }
            catch { return null; }

            return thumb;
        }

        /// <summary>
        /// Builds a matrix that maps originColor exactly onto newColor; equal colours return the
        /// identity matrix.
        /// </summary>
        public static ColorMatrix GetTranslationColorMatrix(Color originColor, Color newColor)
        {
            ColorMatrix cm = new ColorMatrix();

            if (newColor.Equals(originColor))
                return cm;

            // Every input channel gets the same weight, so output R = Rf * (R + G + B). For origin
            // (100, 50, 50) and new (200, 0, 0), Rf is 200 / 200 = 1, and a pixel equal to the
            // origin becomes (200, 0, 0); the ratio does not change on the matrix's 0..1 scale.
            float Rf = Convert.ToSingle(newColor.R) / Convert.ToSingle(originColor.R + originColor.G + originColor.B);
            float Gf = Convert.ToSingle(newColor.G) / Convert.ToSingle(originColor.R + originColor.G + originColor.B);
            float Bf = Convert.ToSingle(newColor.B) / Convert.ToSingle(originColor.R + originColor.G + originColor.B);

            cm.Matrix00 = Rf; cm.Matrix10 = Rf; cm.Matrix20 = Rf;
            cm.Matrix01 = Gf; cm.Matrix11 = Gf; cm.Matrix21 = Gf;
            cm.Matrix02 = Bf; cm.Matrix12 = Bf; cm.Matrix22 = Bf;
            return cm;
        }

        /// <summary>
        /// Captures an area the size of the whole virtual screen (all monitors) into a 24-bit
        /// bitmap without alpha; on failure it returns null.
        /// </summary>
        public static Image GrabScreenShot()
        {
            Bitmap bmap = null;

            try
            {
                int width = Convert.ToInt32(SystemInformation.VirtualScreen.Width);
                int height = Convert.ToInt32(SystemInformation.VirtualScreen.Height);
                int top = Convert.ToInt32(0);
                int left = Convert.ToInt32(0);

                bmap = new Bitmap(width, height, PixelFormat.Format24bppRgb);

                using (Graphics g = Graphics.FromImage(bmap))
                {
                    // Copying starts at screen point (0, 0) and fills the bitmap from its top-left
                    // corner.
                    g.CopyFromScreen(left, top, 0, 0, bmap.Size);
                }
            }
            catch (Exception)
            {
                bmap.Dispose();
                bmap = null;
            }
            return bmap;
        }

        /// <summary>
        /// Always returns null.
        /// </summary>
        public static Image GrabScreenShot_TEST1()
        {
            return null;
        }

        /// <summary>
        /// Loads an image file and turns it upright according to its Exif orientation tag; a
        /// missing file returns null.
        /// </summary>
        public static Image LoadImageFromFile(string file)
        {
            Image image = null;
            RotateFlipType rotateFlipType = RotateFlipType.RotateNoneFlipNone;

            if (System.IO.File.Exists(file))
            {
                // Image.FromFile is used only to read the property items; the image is disposed
                // again right after, which releases its hold on the file.
                image = Image.FromFile(file);

                if (image != null)
                {
                    if (image.PropertyItems != null && image.PropertyItems.Length > 0)
                    {
                        // Orientierung per Exif abprüfen
                        // 274 => Orientierung, 1 => nicht gedreht, 3 => 180°, 6 => 90° im Uhrzeigersinn, 8 == 90° Gegen den Uhrzeigersinn
                        PropertyItem orientationProperty = image.PropertyItems.FirstOrDefault(n => n.Id == 274);

                        if (orientationProperty != null)
                        {
                            // Only the first byte of the tag's value is read.
                            switch (orientationProperty.Value[0])
                            {
                                case 3:
                                    rotateFlipType = RotateFlipType.Rotate180FlipNone;
                                    break;
                                case 6:
                                    rotateFlipType = RotateFlipType.Rotate90FlipNone;
                                    break;
                                case 8:
                                    rotateFlipType = RotateFlipType.Rotate270FlipNone;
                                    break;
                            }
                        }
                    }

                    image.Dispose();
                    image = null;
                }

                // The image returned is the one read from the file stream, not the one used for
                // the Exif check.
                using (FileStream fs = new FileStream(file, FileMode.Open, FileAccess.Read))
                {
                    image = Image.FromStream(fs);
                }

                if (image != null && rotateFlipType != RotateFlipType.RotateNoneFlipNone)
                {
                    // RotateFlip turns the bitmap in place, so the width and height swap for 90
                    // and 270 degrees.
                    image.RotateFlip(rotateFlipType);
                }
            }
            return image;
        }

        /// <summary>
        /// Loads a file and returns a stretched thumbnail of the given size through
        /// GetThumbnailFromImage(Image, Size); an empty path, a missing file or any load error
        /// gives null.
        /// </summary>
        public static Image LoadThumbnailFromImage(string imageFile, Size size)
        {
            Image img = null;
            if (!string.IsNullOrEmpty(imageFile) && File.Exists(imageFile))
            {
                try
                {
                    Image originImage = Image.FromFile(imageFile);
                    if (originImage != null)
                    {
                        img = GetThumbnailFromImage(originImage, size);
                        // The full-size source is disposed once the thumbnail exists, so only the
                        // thumbnail stays in memory.
                        originImage.Dispose();
                    }
                }
                catch { }
            }
            return img;
        }

        /// <summary>
        /// Returns a new grayscale copy of the image with alpha kept; the original is not changed
        /// and must not be null, as its Width is read first.
        /// </summary>
        public static Image MakeGrayscale(Image original)
        {
            //create a blank bitmap the same size as original
            Image result = new Bitmap(original.Width, original.Height);

            //get a graphics object from the new image
            using (Graphics g = Graphics.FromImage(result))
            {
                //create the grayscale ColorMatrix
                ColorMatrix colorMatrix = new ColorMatrix(new float[][]
                        {
                            new float[] {.3f, .3f, .3f, 0, 0},
                            new float[] {.59f, .59f, .59f, 0, 0},
                            new float[] {.11f, .11f, .11f, 0, 0},
                            new float[] {0, 0, 0, 1, 0},
                            new float[] {0, 0, 0, 0, 1}
                    });

                //create some image attributes
                ImageAttributes attributes = new ImageAttributes();
                //set the color matrix attribute
                attributes.SetColorMatrix(colorMatrix);

                //draw the original image on the new image using the grayscale color matrix
                g.DrawImage(original, new Rectangle(0, 0, original.Width, original.Height), 0, 0,
                    original.Width, original.Height, GraphicsUnit.Pixel, attributes);
            }

            return result;
        }

        /// <summary>
        /// Scales both sides by the factor and rounds them with Convert.ToInt32; a 100 x 50 image
        /// at 1.5 becomes 150 x 75, and a null image returns null.
        /// </summary>
        public static Image Zoom(Image image, float zoomFactor)
        {
            Image newImage = null;

            int newWidth = 0;
            int newHeight = 0;

            if (image != null)
            {
                newWidth = Convert.ToInt32(image.Width * zoomFactor);
                newHeight = Convert.ToInt32(image.Height * zoomFactor);

                newImage = image.GetThumbnailImage(newWidth, newHeight, null, System.IntPtr.Zero);
            }

            return newImage;
        }

        /// <summary>
        /// Returns half the measured text width and half the font's ascent height in pixels, the
        /// offset TEST_AddNumberCircle uses to centre text on a point; the caller's rendering
        /// settings are restored before returning.
        /// </summary>
        private static PointF GetMidPointOffset(Graphics g, Font font, string text)
        {
            // Store current graphics smoothing modes
            InterpolationMode im = g.InterpolationMode;
            System.Drawing.Text.TextRenderingHint trh = g.TextRenderingHint;
            System.Drawing.Drawing2D.SmoothingMode sm = g.SmoothingMode;
            // Set quality to produce the best result
            g.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.HighQualityBilinear;
            g.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAlias;
            g.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias;
            // Measure the text size using this quality   
            SizeF textSize = g.MeasureString(text, font, int.MaxValue);
            // Get the text's family
            FontFamily fontFamily = font.FontFamily;
            // Spacing between lines
            float spacing = fontFamily.GetLineSpacing(font.Style);
            // Ascent is the distance from the top of the line to the baseline
            float ascent = fontFamily.GetCellAscent(font.Style);
            // Actual font size
            float fontSize = font.GetHeight(g) * ascent / spacing;
            // Find midpoint
            PointF midPoint = new PointF(textSize.Width / 2, (textSize.Height - (textSize.Height - fontSize)) / 2);
            // Restore previous graphics smoothing modes
            g.InterpolationMode = im;
            g.TextRenderingHint = trh;
            g.SmoothingMode = sm;

            // Done
            return midPoint;
        }

        #endregion
    }
}
