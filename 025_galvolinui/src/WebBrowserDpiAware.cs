/*
 * Hosts the browser control and registers itself as the ActiveX object's OLE client site, so the
 * browser calls this class's IDocHostUIHandler methods. Through GetHostInfo it asks for themed
 * drawing without a 3D border. ShowContextMenu follows IsWebBrowserContextMenuEnabled. Most other
 * callbacks are empty. Outside design mode, script error dialogs and browser shortcut keys are
 * turned off.
 */
using System;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using System.Drawing.Printing;
using System.Runtime.InteropServices.ComTypes;

namespace galvolin.ui
{
	public class WebBrowserDpiAware : WebBrowser, IDocHostUIHandler, IOleClientSite
	{
		public WebBrowserDpiAware()
		{
			if ( !this.DesignMode )
			{
				this.ScriptErrorsSuppressed = true;
				this.WebBrowserShortcutsEnabled = false;
			}
			// This method allows use of a few more events & handling the ContextMenu.
			IOleObject activeXInstance = this.ActiveXInstance as IOleObject;
			// Registration is skipped when the ActiveX instance is absent or not an IOleObject.
			if ( activeXInstance != null )
			{
				activeXInstance.SetClientSite( this );
			}
		}

		void IOleClientSite.SaveObject()
		{
		}

		void IOleClientSite.GetMoniker( uint dwAssign, uint dwWhichMoniker, ref object ppmk )
		{
		}

		void IOleClientSite.GetContainer( ref object ppContainer )
		{
			// Reports the control itself as the container.
			ppContainer = this;
		}

		void IOleClientSite.ShowObject()
		{
		}

		void IOleClientSite.OnShowWindow( bool fShow )
		{
		}

		void IOleClientSite.RequestNewObjectLayout()
		{
		}

		/// <summary>
		/// Returning 0 (S_OK) tells the browser the host handled the menu, so none appears; 1
		/// (S_FALSE) lets the default menu show.
		/// </summary>
		uint IDocHostUIHandler.ShowContextMenu( uint dwID, ref tagPOINT ppt, object pcmdtReserved, object pdispReserved )
		{
			// RichClient Override - Options: Hidden Context Menu and/or Custom Action here
			if ( !this.IsWebBrowserContextMenuEnabled )
			{
				return (uint)0;
			}
			else
			{
				return (uint)1;
			}
		}

		void IDocHostUIHandler.GetHostInfo( ref DOCHOSTUIINFO info )
		{
			// The flags are OR-ed in so that flags the browser already set are kept.
			info.dwFlags = info.dwFlags | (uint)DOCHOSTUIFLAG.DOCHOSTUIFLAG_NO3DBORDER | (uint)DOCHOSTUIFLAG.DOCHOSTUIFLAG_THEME;
		}


		void IDocHostUIHandler.HideUI()
		{
		}

		void IDocHostUIHandler.UpdateUI()
		{
		}

		void IDocHostUIHandler.EnableModeless( int fEnable )
		{
		}

		void IDocHostUIHandler.OnDocWindowActivate( int fActivate )
		{
		}

		void IDocHostUIHandler.OnFrameWindowActivate( int fActivate )
		{
		}

		void IDocHostUIHandler.GetOptionKeyPath( ref string pchKey, uint dw )
		{
		}

		void IDocHostUIHandler.GetExternal( out object ppDispatch )
		{
			// Null means no window.external object is offered to page scripts.
			ppDispatch = null;
		}

		void IDocHostUIHandler.ShowUI( uint dwID, IntPtr pActiveObject, IntPtr pCommandTarget, IntPtr pFrame, IntPtr pDoc )
		{
		}

		void IDocHostUIHandler.ResizeBorder( ref tagRECT prcBorder, IntPtr pUIWindow, int fRameWindow )
		{
		}

		uint IDocHostUIHandler.TranslateAccelerator( ref tagMSG lpMsg, ref Guid pguidCmdGroup, uint nCmdID )
		{
			// Returning S_FALSE lets the browser process every keystroke itself.
			return (uint)1;
		}

		void IDocHostUIHandler.GetDropTarget( IntPtr pDropTarget, ref IntPtr ppDropTarget )
		{
		}

		void IDocHostUIHandler.TranslateUrl( uint dwTranslate, string pchURLIn, ref string ppchURLOut )
		{
		}

		void IDocHostUIHandler.FilterDataObject( System.Runtime.InteropServices.ComTypes.IDataObject pDO, ref System.Runtime.InteropServices.ComTypes.IDataObject ppDORet )
		{
		}
	}
}
