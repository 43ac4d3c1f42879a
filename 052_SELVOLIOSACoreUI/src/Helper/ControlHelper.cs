/*
 * Static helpers for centering one control over another and for finding the edit window inside a
 * native combo box.
 */
namespace SELVOLIO.SA.Core.UI.Helper {
    using SELVOLIO.SA.Core.Native;
    using System;
    using System.Runtime.InteropServices;
    using System.Windows.Forms;

    public class ControlHelper {
        public static void CenterControlTo(Control control, Control parent) {
            // Uses parent.Location, so both controls must share a coordinate space; a parent at
            // (100,100) sized 200x100 and a control sized 50x20 give (175,140).
            int x = ((parent.Location.X + (parent.Width / 2)) - (control.Width / 2));
            int y = ((parent.Location.Y + (parent.Height / 2)) - (control.Height / 2));
            control.Location = new System.Drawing.Point(x, y);
        }

        public static IntPtr GetComboBoxEditHandle2(IntPtr comboBoxHandle) {
            return NativeMethods.FindWindowEx(comboBoxHandle, IntPtr.Zero, "EDIT", "\0");
        }

        public static IntPtr GetComboBoxEditHandle(IntPtr comboBoxHandle) {
            COMBOBOXINFO info;
            info = new COMBOBOXINFO();
            // cbSize must hold the struct size for GetComboBoxInfo; on failure, Zero is returned.
            info.cbSize = Marshal.SizeOf(info);
            return NativeMethods.GetComboBoxInfo(comboBoxHandle, ref info) ? info.hwndEdit : IntPtr.Zero;
        }
    }
}
