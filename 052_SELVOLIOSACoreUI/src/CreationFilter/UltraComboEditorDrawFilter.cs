/*
 * Draw filter that replaces the check box of combo value-list items with one of two resource
 * images, one for checked and one for any other state. GetPhasesToFilter asks for the before-draw
 * phase of check indicators only. DrawElement then draws the image itself and suppresses the
 * default drawing. The class also holds private color-matrix helpers for grayscale and color
 * translation.
 */
namespace SELVOLIO.SA.Core.UI.CreationFilter {
    using Infragistics.Win;
    using SELVOLIO.SA.Core.Infra;
    using SELVOLIO.SA.Core.UI.Properties;
    using System;
    using System.Drawing;
    using System.Drawing.Imaging;
    using System.Windows.Forms;
    

    public class UltraComboEditorDrawFilter : IUIElementDrawFilter {

        public bool DrawElement(DrawPhase drawPhase, ref UIElementDrawParams drawParams) {
            if (drawPhase == DrawPhase.BeforeDrawElement) {
                CheckIndicatorUIElement checkIndicatorUIElement = drawParams.Element as CheckIndicatorUIElement;
                if (checkIndicatorUIElement != null) {
                    //Define own checkbox image in own draw method
                    
                    ValueListItemCheckBoxUIElement parentElement = checkIndicatorUIElement.Parent as ValueListItemCheckBoxUIElement;
                    // Check indicators outside a value-list item fall through to default drawing.
                    if (parentElement != null) {
                        Image img = null;

                        // Empty attributes, so the image keeps its own colors.
                        ImageAttributes imgAttr = new ImageAttributes();

                        // Unchecked and indeterminate states both get the first image.
                        if (parentElement.CheckState != CheckState.Checked) {
                            img = Properties.Resources.o_information_32x32;
                        } else {
                            img = Properties.Resources.o_information_blue_32x32;
                        }

                        // Draws the image into the indicator's rectangle.
                        drawParams.DrawImage(img, checkIndicatorUIElement.Rect, false, imgAttr);
                        // True stops the control from drawing its own check box.
                        return true;
                    }
                }
            }
            return false;
        }

        public Infragistics.Win.DrawPhase GetPhasesToFilter(ref Infragistics.Win.UIElementDrawParams drawParams) {
            if (drawParams.Element is CheckIndicatorUIElement) {
                return DrawPhase.BeforeDrawElement;
            }
            return Infragistics.Win.DrawPhase.None;
        }

        /// <summary>
        /// Each output channel becomes .299 R + .587 G + .114 B of the input, with alpha unchanged;
        /// pure red (255,0,0) becomes about (76,76,76).
        /// </summary>
        private static ColorMatrix GetGrayColorMatrix() {
            ColorMatrix tmpColorMatix = new System.Drawing.Imaging.ColorMatrix(
             new float[][]{
                      new float[] { .299f, .299f, .299f, 0,  0},
                      new float[] { .587f, .587f, .587f, 0,  0},
                      new float[] { .114f, .114f, .114f, 0,  0},
                      new float[] {     0, 0, 0,  1,  0},
                      new float[] {     0,  0,  0,  0,  1}});
            return tmpColorMatix;
        }

        /// <summary>
        /// Builds a matrix that maps originColor to newColor: each output channel is a factor times
        /// the input's R+G+B.
        /// </summary>
        private ColorMatrix GetTranslationColorMatrix(Color originColor, Color newColor) {
            ColorMatrix tmpColorMatix = new ColorMatrix();
            // Equal colors return the identity matrix unchanged.
            if(newColor.Equals(originColor))
                return tmpColorMatix;
            
            // E.g. origin (100,50,50), with a sum of 200, and new (200,0,0) give factors 1, 0 and
            // 0, so an origin pixel becomes (200,0,0). A black origin makes the divisor zero, and
            // the float division gives infinity or NaN instead of throwing.
            float factor1 = (float) newColor.R / (float)(originColor.R + originColor.G + originColor.B);
            float factor2 = (float) newColor.G / (float)(originColor.R + originColor.G + originColor.B);
            float factor3 = (float) newColor.B / (float)(originColor.R + originColor.G + originColor.B);

            tmpColorMatix.Matrix00 = factor1;
            tmpColorMatix.Matrix10 = factor1;
            tmpColorMatix.Matrix20 = factor1;
            
            tmpColorMatix.Matrix01 = factor2;
            tmpColorMatix.Matrix11 = factor2;
            tmpColorMatix.Matrix21 = factor2;
            
            tmpColorMatix.Matrix02 = factor3;
            tmpColorMatix.Matrix12 = factor3;
            tmpColorMatix.Matrix22 = factor3;

            return tmpColorMatix;
        }

        /// <summary>
        /// Returns a new bitmap of the same size drawn through a .3/.59/.11 gray matrix; the
        /// original is left as it is.
        /// </summary>
        private static Image MakeGrayscale(Image original) {
            //create a blank bitmap the same size as original
            Image newBitmap = new Bitmap(original.Width, original.Height);

            //get a graphics object from the new image
            Graphics g = Graphics.FromImage(newBitmap);

            //create the grayscale ColorMatrix
            ColorMatrix colorMatrix = new System.Drawing.Imaging.ColorMatrix(
               new float[][]{
                      new float[] { .3f,  .3f,  .3f, 0,  0},
                      new float[] { .59f, .59f, .59f, 0,  0},
                      new float[] { .11f, .11f, .11f, 0,  0},
                      new float[] {   0,   0,  0,  1,  0},
                      new float[] {   0,  0,  0,  0,  1}});

            //create some image attributes
            ImageAttributes attributes = new ImageAttributes();

            //set the color matrix attribute
            attributes.SetColorMatrix(colorMatrix);

            //draw the original image on the new image
            //using the grayscale color matrix
            g.DrawImage(original, new Rectangle(0, 0, original.Width, original.Height), 0, 0, original.Width, original.Height, GraphicsUnit.Pixel, attributes);

            //dispose the Graphics object
            g.Dispose();
            // The caller owns the returned bitmap and its disposal.
            return newBitmap;
        }
    }
}
