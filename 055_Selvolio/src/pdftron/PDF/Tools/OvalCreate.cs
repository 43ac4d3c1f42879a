/*
 * Drags out an ellipse on screen and turns it into a PDF Circle annotation. Draw builds the WPF
 * Path on its first call and resizes the ellipse on later calls, between the press point and the
 * current drag point. Create turns the shape's bounding box into a Circle annotation on the page
 * where the drag started, while holding the document lock.
 */
namespace pdftron.PDF.Tools
{
    using System;
    using System.Windows;
    using System.Windows.Media;
    using System.Windows.Shapes;

    public class OvalCreate : SingleDragShapeCreate
    {
        protected Path mShape;
        protected EllipseGeometry mEllipseGeometry;

        public OvalCreate(PDFViewWPF view, ToolManager manager)
            : base(view, manager)
        {
            mNextToolMode = ToolManager.ToolType.e_oval_create;
            mToolMode = ToolManager.ToolType.e_oval_create;
        }

        protected override void Draw()
        {
            // The first call only builds the Path and sets its brushes; geometry is sized on later
            // calls.
            if (!mShapeHasBeenCreated)
            {
                // initial settings, called only at build time
                mShapeHasBeenCreated = true;
                mEllipseGeometry = new EllipseGeometry();

                mShape = new Path();
                mShape.Data = mEllipseGeometry;
                if (this.mUseStroke)
                {
                    mShape.Stroke = this.mStrokeBrush;
                }
                if (this.mUseFill)
                {
                    mShape.Fill = this.mFillBrush;
                }
                this.Children.Add(mShape);
            }
            else
            {
                // The stroke is capped at half the smaller side, so a thin shape cannot be filled
                // by its own border. For example, a thickness of 5 with a width of 6 gives 3.
                double z = Math.Min(mDrawThickness, Math.Min(this.Width, this.Height) / 2);
                mShape.StrokeThickness = z;
                double w = Math.Abs(mDownPoint.X - mDragPoint.X);
                double h = Math.Abs(mDownPoint.Y - mDragPoint.Y);
                // The center is the midpoint of the drag, shifted by the crop box's top-left
                // client coordinates.
                mEllipseGeometry.Center = new Point((mDownPoint.X + mDragPoint.X) / 2 - mPageCropOnClient.x1, (mDownPoint.Y + mDragPoint.Y) / 2 - mPageCropOnClient.y1);
                // WPF centres a stroke on the geometry edge, so taking z/2 off each radius keeps
                // the drawn outline inside the dragged box.
                mEllipseGeometry.RadiusX = w / 2 - z / 2;
                mEllipseGeometry.RadiusY = h / 2 - z / 2;
            }
        }

        protected override void Create()
        {
            try
            {
                mPDFView.DocLock(true);
                pdftron.PDF.Rect bbox = GetShapeBBox();
                // A drag may go in any direction; Normalize orders the corners so x1 <= x2 and y1
                // <= y2.
                bbox.Normalize();
                pdftron.PDF.Annots.Circle annot =  pdftron.PDF.Annots.Circle.Create(mPDFView.GetDoc().GetSDFDoc(), bbox);
                SetStyle(annot, true);

                annot.RefreshAppearance();
                mPDFView.GetDoc().GetPage(mDownPageNumber).AnnotPushBack(annot);
                mAnnotPageNum = mDownPageNumber;
                mAnnot = annot;
                mPDFView.Update(annot, mDownPageNumber);
            }
            catch (Exception)
            {
            }
            finally
            {
                // Runs in finally, so the lock taken above is released even when creation throws.
                mPDFView.DocUnlock();
            }
            mToolManager.RaiseAnnotationAddedEvent(mAnnot);
        }
    }
}
