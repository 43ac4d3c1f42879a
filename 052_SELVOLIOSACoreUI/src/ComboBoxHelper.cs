/*
 * Static helpers that link a WinForms ComboBox's selection to ComboBoxItem values, and that fetch
 * the native child windows of a combo box through Win32 calls. Value lookups compare each item's
 * Value with Equals. The selection setters turn enums and integers into strings and match them
 * against each item's ID.
 */
using Infragistics.Win.UltraWinEditors;
using SELVOLIO.SA.Core;
using SELVOLIO.SA.Core.Native;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using System.Runtime.InteropServices;

namespace SELVOLIO.SA.Core.UI {
    public class ComboBoxHelper {
        /// <summary>
        /// Returns the first item whose Value equals itemValue, or null when none matches; an item
        /// whose Value is null throws during the comparison.
        /// </summary>
        public static ComboBoxItem FindComboBoxItem<TValue>(List<ComboBoxItem> allItems, TValue itemValue) {
            return allItems.FirstOrDefault(n => n.Value.Equals(itemValue));
        }

        public static TValue GetSelectedComboBoxValue<TValue>(ComboBox control) {
            // Yields default(TValue) when nothing is selected or the selection is not a
            // ComboBoxItem; the unboxing cast throws if Value is not a TValue.
            return (control.SelectedItem == null || !(control.SelectedItem is ComboBoxItem)) ? default(TValue)
                 : (TValue)(control.SelectedItem as ComboBoxItem).Value;
        }

        public static void SetSelectedComboBoxValue(ComboBox control, Enum id) {
            // Converts the enum to its underlying numeric type first, so a member with value 3
            // matches an item whose ID is "3" and not one keyed by the member name.
            SetSelectedComboBoxValue(control, Convert.ChangeType(id, id.GetTypeCode()).ToString());
        }

        public static void SetSelectedComboBoxValue(ComboBox control, int id) {
            SetSelectedComboBoxValue(control, id.ToString());
        }

        public static void SetSelectedComboBoxValue(ComboBox control, string id) {
            // Leaves the selection unchanged when no ID matches; the foreach cast throws if an
            // item reached before a match is not a ComboBoxItem.
            foreach (ComboBoxItem item in control.Items) {
                if (item.ID == id) {
                    control.SelectedItem = item;
                    break;
                }
            }
        }

        public static IntPtr GetComboBoxEditHandle2(IntPtr comboBoxHandle) {
            return NativeMethods.FindWindowEx(comboBoxHandle, IntPtr.Zero, "EDIT", "\0");
        }

        public static IntPtr GetComboBoxEditHandle(IntPtr comboBoxHandle) {
            // GetComboBoxInfo needs cbSize set to the structure's marshalled size before the call.
            var comboBoxInfo = new COMBOBOXINFO();
            comboBoxInfo.cbSize = Marshal.SizeOf(comboBoxInfo); // initialize size

            // Returns IntPtr.Zero when the native call fails.
            return NativeMethods.GetComboBoxInfo(comboBoxHandle, ref comboBoxInfo)
                ? comboBoxInfo.hwndEdit : IntPtr.Zero;
        }
        static IntPtr GetComboBoxListHandle(IntPtr comboBoxHandle) {
            var comboBoxInfo = new COMBOBOXINFO();
            comboBoxInfo.cbSize = Marshal.SizeOf(comboBoxInfo); // initialize size

            return NativeMethods.GetComboBoxInfo(comboBoxHandle, ref comboBoxInfo)
                ? comboBoxInfo.hwndList : IntPtr.Zero;
        }
    }
}
