using System.Drawing;
using System.Windows.Forms;

namespace galvolin.ui
{
	/// <summary>
	/// The title bar browser of XPForm: its size is set by the form in pixels, so form scaling
	/// leaves it alone.
	/// </summary>
	internal class NoScaleBrowser : WebBrowser
	{
		protected override void ScaleControl(SizeF factor, BoundsSpecified specified)
		{
		}
	}
}
