/*
 * Draws a rubber-band rectangle while the user drags, then turns it into a Square annotation on
 * the page where the drag began. Draw creates the WPF Path on its first call and resizes it on
 * later calls. Create writes the annotation under the document lock, and CheckBounds keeps drag
 * points inside the page crop box.
 */
using System;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Windows.Shapes;
using pdftron.PDF;
using pdftron.PDF.Tools;
using System.Windows.Controls.Primitives;

namespace pdftron.PDF.Tools
{
	public class RectCreate : SingleDragShapeCreate
	{
		protected Path mShape;
		protected RectangleGeometry mRectangleGeometry;

		public RectCreate(PDFViewWPF view, ToolManager manager) : base(view, manager)
		{
			// Set default next tool
			mNextToolMode = ToolManager.ToolType.e_rect_create;

			// Set this early on because property is checked before the tool is actually created.
			mToolMode = ToolManager.ToolType.e_rect_create;
		}

		/// <summary>
		/// The first call only builds the Path and adds it to the canvas; sizing starts with the
		/// next call.
		/// </summary>
		protected override void Draw()
		{
			if (!mShapeHasBeenCreated)
			{
				mShapeHasBeenCreated = true;

				mRectangleGeometry = new RectangleGeometry();
				mShape = new Path();
				mShape.Data = mRectangleGeometry;
				if (mUseStroke)
				{
					mShape.Stroke = mStrokeBrush;
				}
				if (mUseFill)
				{
					mShape.Fill = mFillBrush;
				}

				Children.Add(mShape);
				return;
			}

			// The stroke is clamped to half the smaller of the tool's Width and Height. For
			// example, thickness 10 with Width 12 and Height 6 gives 3.
			double mStrokeThicknessL = Math.Min(mDrawThickness, Math.Min(Width, Height) / 2.0);
			mShape.StrokeThickness = mStrokeThicknessL;
			// The drag corners are made relative to the crop box's top-left, and Min/Abs allow
			// dragging in any direction.
			double x = Math.Min(mDownPoint.X, mDragPoint.X) - mPageCropOnClient.x1;
			double y = Math.Min(mDownPoint.Y, mDragPoint.Y) - mPageCropOnClient.y1;
			double width = Math.Abs(mDownPoint.X - mDragPoint.X);
			double height = Math.Abs(mDownPoint.Y - mDragPoint.Y);
			mRectangleGeometry.Rect = new System.Windows.Rect(x, y, width, height);
		}


		protected override void Create()
		{
			try
			{
				// The lock is released in finally, so a failed creation still unlocks the
				// document.
				mPDFView.DocLock(true);

				Rect bbox = GetShapeBBox();
				// Grows the box by half the stroke on each side, so the annotation rect covers the
				// full border width.
				bbox.Inflate(mStrokeThickness / 2);
				pdftron.PDF.Annots.Square square = pdftron.PDF.Annots.Square.Create(mPDFView.GetDoc().GetSDFDoc(), bbox);
				SetStyle(square, true);
				square.RefreshAppearance();
				mPDFView.GetDoc().GetPage(mDownPageNumber).AnnotPushBack(square);
				mAnnotPageNum = mDownPageNumber;
				mAnnot = square;

				mPDFView.Update(square, mDownPageNumber);
			}
			catch (System.Exception)
			{
			}
			finally
			{
				mPDFView.DocUnlock();
			}

			mToolManager.RaiseAnnotationAddedEvent(mAnnot);
		}

		/// <summary>
		/// Clamps a drag point at least half the stroke inside the crop box. For example, with x1 =
		/// 10 and half thickness 2, X = 5 becomes 12.
		/// </summary>
		protected override void CheckBounds(ref Point point)
		{
			if (mPageCropOnClient != null)
			{
				if (point.X < mPageCropOnClient.x1 + mHalfThickness)
				{
					point.X = mPageCropOnClient.x1 + mHalfThickness;
				}

				if (point.X > mPageCropOnClient.x2 - mHalfThickness)
				{
					point.X = mPageCropOnClient.x2 - mHalfThickness;
				}

				if (point.Y < mPageCropOnClient.y1 + mHalfThickness)
				{
					point.Y = mPageCropOnClient.y1 + mHalfThickness;
				}

				if (point.Y > mPageCropOnClient.y2 - mHalfThickness)
				{
					point.Y = mPageCropOnClient.y2 - mHalfThickness;
				}
			}
		}
	}
}
