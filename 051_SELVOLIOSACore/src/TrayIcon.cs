/*
 * Wraps a WinForms NotifyIcon so callers can show a tray icon, set its tooltip, balloon tip and
 * menu, and receive its mouse and balloon events with the wrapper as sender. The constructor
 * builds and shows the icon at once, and the properties read and write the inner NotifyIcon
 * directly. SetIconFromBitmap swaps in a bitmap-based icon and keeps its unmanaged handle so that
 * the next swap or Dispose can free it.
 */
using System;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace SELVOLIO.SA.Core
{
	public class TrayIcon : IDisposable
	{
		#region Constructor

		/// <summary>
		/// The icon is in the tray as soon as construction finishes, because Initialize ends by
		/// setting Visible.
		/// </summary>
		public TrayIcon(Icon icon) => Initialize(icon);

		~TrayIcon() => Dispose();

		#endregion

		#region Events

		/// <summary>
		/// Each event is raised by a matching handler below whenever the inner NotifyIcon raises
		/// its own, with the original arguments passed on.
		/// </summary>
		public event EventHandler BalloonTipClicked;
		public event EventHandler BalloonTipClosed;
		public event EventHandler BalloonTipShown;
		public event EventHandler Click;
		public event EventHandler Disposed;
		public event EventHandler DoubleClick;
		public event MouseEventHandler MouseClick;
		public event MouseEventHandler MouseDoubleClick;
		public event MouseEventHandler MouseDown;
		public event MouseEventHandler MouseMove;
		public event MouseEventHandler MouseUp;

		#endregion

		#region Public Properties 

		public ToolTipIcon BalloonTipIcon
		{
			get { return _notifyIcon.BalloonTipIcon; }
			set { _notifyIcon.BalloonTipIcon = value; }
		}
		public string BalloonTipText
		{
			get { return _notifyIcon.BalloonTipText; }
			set { _notifyIcon.BalloonTipText = value; }
		}
		public string BalloonTipTitle
		{
			get { return _notifyIcon.BalloonTipTitle; }
			set { _notifyIcon.BalloonTipTitle = value; }
		}
		public ContextMenuStrip ContextMenuStrip
		{
			get { return _notifyIcon.ContextMenuStrip; }
			set { _notifyIcon.ContextMenuStrip = value; }
		}
		public Icon Icon
		{
			get { return _notifyIcon.Icon; }
			set { _notifyIcon.Icon = value; }
		}
		public object Tag
		{
			get { return _notifyIcon.Tag; }
			set { _notifyIcon.Tag = value; }
		}
		public string Text
		{
			get { return _notifyIcon.Text; }
			set { _notifyIcon.Text = value; }
		}
		public bool Visible
		{
			get { return _notifyIcon.Visible; }
			set { _notifyIcon.Visible = value; }
		}

		#endregion

		#region Private Properties 

		public NotifyIcon _notifyIcon = null;

		#endregion

		#region Private Methods 

		/// <summary>
		/// Passes this wrapper instead of the NotifyIcon as sender, so subscribers see the
		/// TrayIcon.
		/// </summary>
		private void _notifyIcon_BalloonTipClicked(object sender, EventArgs e)
		{
			EventHelper.FireEvent(BalloonTipClicked, this, e);
		}
		private void _notifyIcon_BalloonTipClosed(object sender, EventArgs e)
		{
			EventHelper.FireEvent(BalloonTipClosed, this, e);
		}
		private void _notifyIcon_BalloonTipShown(object sender, EventArgs e)
		{
			EventHelper.FireEvent(BalloonTipShown, this, e);
		}
		private void _notifyIcon_Click(object sender, EventArgs e)
		{
			EventHelper.FireEvent(Click, this, e);
		}
		private void _notifyIcon_Disposed(object sender, EventArgs e)
		{
			EventHelper.FireEvent(Disposed, this, e);
		}
		private void _notifyIcon_DoubleClick(object sender, EventArgs e)
		{
			EventHelper.FireEvent(DoubleClick, this, e);
		}
		private void _notifyIcon_MouseClick(object sender, MouseEventArgs e)
		{
			EventHelper.FireEvent(MouseClick, this, e);
		}
		private void _notifyIcon_MouseDoubleClick(object sender, MouseEventArgs e)
		{
			EventHelper.FireEvent(MouseDoubleClick, this, e);
		}
		private void _notifyIcon_MouseDown(object sender, MouseEventArgs e)
		{
			EventHelper.FireEvent(MouseDown, this, e);
		}
		private void _notifyIcon_MouseMove(object sender, MouseEventArgs e)
		{
			EventHelper.FireEvent(MouseMove, this, e);
		}
		private void _notifyIcon_MouseUp(object sender, MouseEventArgs e)
		{
			EventHelper.FireEvent(MouseUp, this, e);
		}

		#endregion

		#region Public Methods
		private void Initialize(Icon icon)
		{
			_notifyIcon = new NotifyIcon();
			_notifyIcon.Icon = icon;
			// Starts with an empty menu, so callers can add items to ContextMenuStrip without
			// creating one first.
			_notifyIcon.ContextMenuStrip = new ContextMenuStrip();

			_notifyIcon.MouseUp += new MouseEventHandler(_notifyIcon_MouseUp);
			_notifyIcon.MouseMove += new MouseEventHandler(_notifyIcon_MouseMove);
			_notifyIcon.MouseDown += new MouseEventHandler(_notifyIcon_MouseDown);
			_notifyIcon.MouseDoubleClick += new MouseEventHandler(_notifyIcon_MouseDoubleClick);
			_notifyIcon.MouseClick += new MouseEventHandler(_notifyIcon_MouseClick);
			_notifyIcon.DoubleClick += new EventHandler(_notifyIcon_DoubleClick);
			_notifyIcon.Disposed += new EventHandler(_notifyIcon_Disposed);
			_notifyIcon.Click += new EventHandler(_notifyIcon_Click);
			_notifyIcon.BalloonTipShown += new EventHandler(_notifyIcon_BalloonTipShown);
			_notifyIcon.BalloonTipClosed += new EventHandler(_notifyIcon_BalloonTipClosed);
			_notifyIcon.BalloonTipClicked += new EventHandler(_notifyIcon_BalloonTipClicked);

			// Made visible only after every handler is attached.
			_notifyIcon.Visible = true;
		}
		/// <summary>
		/// Removes the tray icon first, then frees the handle made by SetIconFromBitmap; setting
		/// _hIcon back to zero keeps a second call from destroying it again.
		/// </summary>
		public void Dispose()
		{
			RemoveTrayIcon();
			if (_hIcon != IntPtr.Zero)
			{
				DestroyIcon(_hIcon);
				_hIcon = IntPtr.Zero;
			}
		}
		public void RemoveTrayIcon()
		{
			if (_notifyIcon != null)
			{
				// Hiding before disposing takes the icon out of the notification area at once.
				_notifyIcon.Visible = false;
				_notifyIcon.Dispose();
			}
		}
		/// <summary>
		/// GetHicon makes an unmanaged handle, and Icon.FromHandle does not take ownership of it,
		/// so the handle is kept in _hIcon and destroyed on the next call or in Dispose. Any
		/// exception is swallowed.
		/// </summary>
		public void SetIconFromBitmap(Bitmap bmp)
		{
			try
			{
				if (_hIcon != IntPtr.Zero)
				{
					DestroyIcon(_hIcon);
				}

				if (bmp != null && _notifyIcon != null)
				{
					_notifyIcon.Icon = Icon.FromHandle(_hIcon = bmp.GetHicon());
				}
			}
			catch { }
		}

		#endregion

		#region Win32

		/// <summary>
		/// Handle from the last SetIconFromBitmap call; zero means there is nothing to destroy.
		/// </summary>
		IntPtr _hIcon = IntPtr.Zero;

		[DllImport("user32.dll", CharSet = CharSet.Auto)]
		static extern bool DestroyIcon(IntPtr handle);

		#endregion
	}
}
