using System;
using System.Windows;
using System.Windows.Input;
using System.Windows.Interop;
using Selvolio.Shared.View.Types;

namespace Selvolio.Shared.View.Controls
{
    /// <summary>
    /// The suite's window: its InteractionType (mouse or touch) is followed by the Ra* controls inside it,
    /// CommandMaximize toggles maximized and normal, ApplicationCommands.Close closes it, and the dialog keys (Alt+Enter, Escape) are raised as
    /// DialogKeyPressed, where a handler may cancel them; an uncancelled Escape closes the window.
    /// </summary>
    public class RaWindow : Window
    {
        public static readonly RoutedCommand CommandMaximize = new RoutedCommand("Maximize", typeof(RaWindow));

        public static readonly DependencyProperty InteractionTypeProperty = DependencyProperty.Register(
            "InteractionType", typeof(InteractionType), typeof(RaWindow), new PropertyMetadata(InteractionType.Mouse));

        public static readonly DependencyProperty DialogKeysProperty = DependencyProperty.Register(
            "DialogKeys", typeof(RaWindowDialogKeys), typeof(RaWindow), new PropertyMetadata(RaWindowDialogKeys.All));

        public RaWindow()
        {
            CommandBindings.Add(new CommandBinding(CommandMaximize, (s, e) =>
                WindowState = WindowState == WindowState.Maximized ? WindowState.Normal : WindowState.Maximized));
            CommandBindings.Add(new CommandBinding(ApplicationCommands.Close, (s, e) => Close()));
        }

        public InteractionType InteractionType
        {
            get { return (InteractionType)GetValue(InteractionTypeProperty); }
            set { SetValue(InteractionTypeProperty, value); }
        }

        /// <summary>The dialog keys that the window handles.</summary>
        public RaWindowDialogKeys DialogKeys
        {
            get { return (RaWindowDialogKeys)GetValue(DialogKeysProperty); }
            set { SetValue(DialogKeysProperty, value); }
        }

        /// <summary>The window's Win32 source; the handle is made when it does not exist yet.</summary>
        public HwndSource HwndSource
        {
            get { return HwndSource.FromHwnd(new WindowInteropHelper(this).EnsureHandle()); }
        }

        /// <summary>Shows the window modally over the given owner.</summary>
        public bool? ShowDialog(Window owner)
        {
            Owner = owner;
            return ShowDialog();
        }

        public event EventHandler<SelvolioDialogKeyEventArgs> DialogKeyPressed;

        public event EventHandler<RaWindowStateChangedArs> RaWindowStateChanged;

        protected override void OnStateChanged(EventArgs e)
        {
            base.OnStateChanged(e);
            RaWindowStateChanged?.Invoke(this, new RaWindowStateChangedArs(WindowState));
        }

        protected override void OnPreviewKeyDown(KeyEventArgs e)
        {
            base.OnPreviewKeyDown(e);
            var key = e.Key == Key.System ? e.SystemKey : e.Key;
            var dialogKey = key == Key.Escape ? RaWindowDialogKeys.Escape
                : key == Key.Enter && Keyboard.Modifiers == ModifierKeys.Alt ? RaWindowDialogKeys.AltEnter
                : RaWindowDialogKeys.None;
            if (dialogKey == RaWindowDialogKeys.None || !DialogKeys.HasFlag(dialogKey))
            {
                return;
            }

            var args = new SelvolioDialogKeyEventArgs(dialogKey);
            DialogKeyPressed?.Invoke(this, args);
            if (!args.Cancel && dialogKey == RaWindowDialogKeys.Escape)
            {
                e.Handled = true;
                Close();
            }
        }
    }
}
