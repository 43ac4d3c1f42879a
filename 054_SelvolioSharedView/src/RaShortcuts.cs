/*
 * Turns keyboard shortcuts into text sent by window message to a target window whose handle is
 * read from the registry when the singleton is created. GetRaShortcutBindings builds KeyBindings
 * for Ctrl, Ctrl+Shift, Ctrl+Alt and Ctrl+Alt+Shift on most keys, and RaShortcutBehavior installs
 * these bindings. Each binding calls HandleShortcut, which can also be called directly with a key,
 * a KeyEventArgs or a caller handle. HandleShortcut filters the key and modifiers, determines the
 * caller window, formats the text in CreateMessageText and sends it.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Runtime.InteropServices;
using System.Windows;
using System.Windows.Input;
using System.Windows.Interactivity;
using Microsoft.Win32;
using Selvolio.Central.Winapi;
using Selvolio.Shared.ViewModel.Commands;

namespace Selvolio.Shared.View
{
    public class RaShortcuts
    {
        private static readonly Lazy<RaShortcuts> instance = new Lazy<RaShortcuts>(() => new RaShortcuts());

        /// <summary>
        /// Target window for the messages. When the registry value is missing, it stays IntPtr.Zero
        /// and HandleShortcut returns without sending anything.
        /// </summary>
        private readonly IntPtr messageHandle = IntPtr.Zero;
        /// <summary>
        /// Keys that are skipped both when the bindings are built and when a shortcut is handled.
        /// </summary>
        private readonly List<Key> ignoredKeys = new List<Key>
                                                 {
                                                     Key.LeftAlt,
                                                     Key.RightAlt,
                                                     Key.LeftShift,
                                                     Key.RightShift,
                                                     Key.LeftCtrl,
                                                     Key.RightCtrl,
                                                     Key.LWin,
                                                     Key.RWin,
                                                     Key.DeadCharProcessed
                                                 };

        /// <summary>
        /// Created in the constructor but evaluated only on first access to ShortcutBindings, so
        /// the key enumeration runs only when the bindings are actually requested.
        /// </summary>
        public Lazy<ReadOnlyCollection<InputBinding>> shortcutBindings;

        private RaShortcuts()
        {
            try
            {
                var registrySettings = Registry.GetValue("HKEY_CURRENT_USER\\Software\\SELVOLIO\\SELVOLIO\\Hauptmenü", "MessageHandle", null);
                if (registrySettings != null)
                {
                    // The registry value is unboxed as an int, which matches a DWORD value.
                    messageHandle = new IntPtr((int)registrySettings);
                }

                shortcutBindings = new Lazy<ReadOnlyCollection<InputBinding>>(GetRaShortcutBindings);
            }
            catch (Exception)
            {
            }
        }

        [DllImport("user32.dll")]
        private static extern IntPtr GetActiveWindow();

        public static RaShortcuts Instance { get { return instance.Value; } }

        public ReadOnlyCollection<InputBinding> ShortcutBindings
        {
            get { return shortcutBindings.Value; }
        }

        public void HandleShortcut(Key key, ModifierKeys modifiers, IntPtr callerHandle)
        {
            // Formats the handle as the caller text, e.g. 0x1A2B gives "HWND00001A2B".
            HandleShortcut(key, modifiers, $"HWND{callerHandle.ToInt32():X8}");
        }

        public void HandleShortcut(Key key, ModifierKeys modifiers, string caller = null)
        {
            try
            {
                if (messageHandle == IntPtr.Zero)
                {
                    return;
                }

                // Continues only when Control is among the modifiers or the modifiers are exactly
                // Alt. For example, Shift+A and Alt+Shift+A are ignored, while Ctrl+Shift+A and
                // Alt+A continue. A modifier key pressed on its own is also ignored.
                if(ignoredKeys.Contains(key) || !(modifiers.HasFlag(ModifierKeys.Alt | ModifierKeys.Control) 
                                                || modifiers == ModifierKeys.Alt 
                                                || (modifiers.HasFlag(ModifierKeys.Control))))
                {
                    return;
                }

                if (string.IsNullOrEmpty(caller))
                {
                    // GetActiveWindow returns the active window attached to the calling thread's
                    // message queue. When there is none, caller stays empty and no caller is
                    // appended to the text.
                    var activeWindow = GetActiveWindow();
                    if (activeWindow != IntPtr.Zero)
                    {
                        caller = $"HWND{activeWindow.ToInt32():X8}";
                    }
                }

                var message = CreateMessageText(key, modifiers, caller);
                if (message.Length > 0)
                {
                    // This local shadows the field: it holds the unmanaged UTF-16 copy of the text
                    // passed as lParam, while this.messageHandle is the destination window.
                    var messageHandle = Marshal.StringToHGlobalUni(message);
                    try
                    {
                        // Message 0x0C is WM_SETTEXT, whose lParam points to the text. SendMessage
                        // waits until the target has processed the message, so the buffer can be
                        // freed right afterwards.
                        User32.SendMessage(this.messageHandle, 0x0C, IntPtr.Zero, messageHandle);
                    }
                    finally
                    {
                        Marshal.FreeHGlobal(messageHandle);
                    }
                }
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// For each Key value except the ignored keys, Q and E, adds four bindings: Ctrl+Alt,
        /// Ctrl+Alt+Shift, Ctrl and Ctrl+Shift. Alt alone is never bound here, so an Alt-only
        /// shortcut such as Alt+F1 reaches HandleShortcut only through a direct call.
        /// </summary>
        private ReadOnlyCollection<InputBinding> GetRaShortcutBindings()
        {
            var result = new List<InputBinding>();

            const ModifierKeys ShiftControlCombinationValue = ModifierKeys.Control | ModifierKeys.Shift;

            foreach (Key key in Enum.GetValues(typeof(Key)))
            {
                if (ignoredKeys.Contains(key))
                {
                    continue;
                }

                const ModifierKeys altGrModifiers = ModifierKeys.Alt | ModifierKeys.Control;
                const ModifierKeys altGrShiftModifiers = altGrModifiers | ModifierKeys.Shift;

                // Each lambda captures this copy, so every command reports the key it was created
                // for.
                var CapturedKey = key;
                if(key == Key.Q || key == Key.E) continue;
                result.Add(new KeyBinding(new RelayCommand(() => HandleShortcut(CapturedKey, altGrModifiers)), key,
                                          altGrModifiers));
                result.Add(new KeyBinding(new RelayCommand(() => HandleShortcut(CapturedKey, altGrShiftModifiers)), key,
                                          altGrShiftModifiers));
                result.Add(new KeyBinding(new RelayCommand(() => HandleShortcut(CapturedKey, ModifierKeys.Control)), key,
                                          ModifierKeys.Control));
                result.Add(new KeyBinding(new RelayCommand(() => HandleShortcut(CapturedKey, ShiftControlCombinationValue)), key,
                                          ShiftControlCombinationValue));
            }

            return new ReadOnlyCollection<InputBinding>(result);
        }

        public void HandleShortcut(KeyEventArgs keyEventArgs, string caller = null)
        {
            // While Alt is held, WPF reports Key.System and puts the actual key in SystemKey, so
            // this passes the real key on.
            HandleShortcut(keyEventArgs.Key == Key.System ? keyEventArgs.SystemKey : keyEventArgs.Key, keyEventArgs.KeyboardDevice.Modifiers, caller);
        }

        private string CreateMessageText(Key key, ModifierKeys modifiers, string caller = "")
        {
            caller = caller ?? string.Empty;

            var msgText = string.Empty;

            // Virtual-key code of the WPF key. For letters and digits it equals the ASCII code of
            // the upper-case character, e.g. Key.B gives 66 and therefore "B".
            var mappedKey = KeyInterop.VirtualKeyFromKey(key);
            string mappedKey2;
            // Key.F1 to Key.F12 are 90 to 101 in the WPF enum, and their virtual-key codes start
            // at 112, so subtracting 111 gives the number; e.g. F5 has code 116 and becomes "F5".
            if ((int)key >= 90 && (int)key <= 101) // F1-F12
            {
                mappedKey2 = "F" + (mappedKey - 111);
            }
            else
            {
                mappedKey2 = Convert.ToChar(mappedKey).ToString();
            }

            // Alt+F1 with no other modifier is sent as "ALTGRF1", even though Control is not
            // pressed.
            if (key == Key.F1 && modifiers == ModifierKeys.Alt)
            {
                msgText = "ALTGR" + mappedKey2;
            }
            else
            {
                if (
                    modifiers.HasFlag(ModifierKeys.Alt | ModifierKeys.Control))
                {
                    msgText = "ALTGR";
                    if (modifiers.HasFlag(ModifierKeys.Shift))
                    {
                        msgText += "S";
                    }
                }
                else if ((key == Key.A || key == Key.I || key == Key.K) && modifiers.HasFlag(ModifierKeys.Control))
                {
                    msgText = "STRG";
                    if (modifiers.HasFlag(ModifierKeys.Shift))
                    {
                        msgText += "S";
                    }
                }

                if (msgText.Length > 0)
                {
                    msgText += mappedKey2;
                }
            }

            // The trailing space is always added, so the Length check in HandleShortcut passes for
            // every text built here. Example: Ctrl+Shift+K with caller "HWND00001A2B" gives
            // "STRGSK" plus " " plus " HWND00001A2B", leaving two spaces before the caller. Ctrl+B
            // with the same caller gives just the two spaces and the caller.
            msgText += " ";

            if (msgText.Length > 0 && caller.Length > 0)
            {
                msgText += " " + caller;
            }

            return msgText;
        }
    }
}
