/*
 * Builds lists of ComboBoxItem for WinForms combo boxes from enum members, integer ranges, strings
 * and RM data fetched from RMHelper, RMCalendarHelper and RMReferenceHelper. Each full builder
 * also reports, through an out parameter, the item matching a requested value. The shorter
 * overloads forward default values to those builders and discard that item. After a list is bound
 * to a ComboBox, GetSelectedComboBoxValue reads the chosen item's Value back.
 * SetSelectedComboBoxValue selects an item by comparing its ID text.
 */
using SELVOLIO.SA.Core;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

namespace SELVOLIO.Central
{
    public class RMComboBoxHelper
    {
        public static List<ComboBoxItem> CreateComboBoxItems_Enum<T>() where T : Enum
        {
            // Passing null for the exclusions resolves to the ICollection<T> overload, because
            // null cannot convert to a T that is only known to be an Enum.
            return CreateComboBoxItems_Enum(default(T), null, out ComboBoxItem _);
        }

        public static List<ComboBoxItem> CreateComboBoxItems_Enum<T>(T excludedValue) where T : Enum
        {
            return CreateComboBoxItems_Enum(default(T), excludedValue, out ComboBoxItem _);
        }

        public static List<ComboBoxItem> CreateComboBoxItems_Enum<T>(
            T selectedValue, out ComboBoxItem selectedItem) where T : Enum
        {
            return CreateComboBoxItems_Enum(selectedValue, null, out selectedItem);
        }

        public static List<ComboBoxItem> CreateComboBoxItems_Enum<T>(
            T selectedValue, T excludedValue, out ComboBoxItem selectedItem) where T : Enum
        {
            // The single excluded value is wrapped in a one-element list and handed to the
            // collection overload.
            return CreateComboBoxItems_Enum(selectedValue, new List<T> { excludedValue }, out selectedItem);
        }

        public static List<ComboBoxItem> CreateComboBoxItems_Enum<T>(
            T selectedValue, ICollection<T> excludedValues, out ComboBoxItem selectedItem) where T : Enum
        {
            List<ComboBoxItem> result = new List<ComboBoxItem>();

            // A null exclusion list is replaced by an empty one, so the Contains call below needs
            // no null check.
            if (excludedValues == null)
                excludedValues = new List<T>();

            // Enum.GetValues returns members sorted by the unsigned magnitude of their values, so
            // items appear in that order rather than in declaration order.
            var enumValues = Enum.GetValues(typeof(T));
            foreach (var value in enumValues)
            {
                if (excludedValues.Contains((T)value))
                    continue;

                result.Add(new ComboBoxItem((Enum)value));
            }

            // Selection is resolved after filtering, so an excluded selected value yields null.
            // FindComboBoxItem returns the first item whose Value equals the selected value.
            selectedItem = FindComboBoxItem(result, selectedValue);

            return result;
        }

        public static List<ComboBoxItem> CreateComboBoxItems_Enum<T>(
            IEnumerable<T> values) where T : Enum
        {
            return CreateComboBoxItems_Enum(values, default(T), out ComboBoxItem _);
        }

        /// <summary>
        /// Keeps the caller's order and any duplicates, with no exclusions. A null sequence gives
        /// an empty list and a null selected item.
        /// </summary>
        public static List<ComboBoxItem> CreateComboBoxItems_Enum<T>(
            IEnumerable<T> values, T selectedValue, out ComboBoxItem selectedItem) where T : Enum
        {
            List<ComboBoxItem> result = new List<ComboBoxItem>();

            if (values != null)
            {
                foreach (var value in values)
                {
                    result.Add(new ComboBoxItem((Enum)value));
                }
            }

            selectedItem = FindComboBoxItem(result, selectedValue);

            return result;
        }

        public static List<ComboBoxItem> CreateComboBoxItems_Int(int min, int max)
        {
            return CreateComboBoxItems_Int(min, max, 0, out ComboBoxItem _);
        }

        /// <summary>
        /// Builds one item per integer from min to max inclusive, each with its number as text: min
        /// 1 and max 3 give "1", "2", "3". If min exceeds max, the list is empty and selectedItem
        /// stays null.
        /// </summary>
        public static List<ComboBoxItem> CreateComboBoxItems_Int(
            int min, int max, int selectedValue, out ComboBoxItem selectedItem)
        {
            List<ComboBoxItem> result = new List<ComboBoxItem>();

            ComboBoxItem criControl = null;
            selectedItem = null;
            for (int i = min; i <= max; i++)
            {
                criControl = new ComboBoxItem(i, i.ToString());
                result.Add(criControl);

                // There is no break: the loop builds the whole list while remembering the matching
                // item.
                if (criControl.IntValue == selectedValue)
                {
                    selectedItem = criControl;
                }
            }

            return result;
        }

        public static List<ComboBoxItem> CreateComboBoxItems_Int(IEnumerable<int> values)
        {
            return CreateComboBoxItems_Int(values, 0, out ComboBoxItem _);
        }

        /// <summary>
        /// Works like the range version over an arbitrary sequence, which must not be null because
        /// foreach dereferences it. If a value repeats, the last matching item is the one reported.
        /// </summary>
        public static List<ComboBoxItem> CreateComboBoxItems_Int(
            IEnumerable<int> values, int selectedValue, out ComboBoxItem selectedItem)
        {
            List<ComboBoxItem> result = new List<ComboBoxItem>();

            ComboBoxItem criControl = null;
            selectedItem = null;
            foreach (var value in values)
            {
                criControl = new ComboBoxItem(value, value.ToString());
                result.Add(criControl);

                if (criControl.IntValue == selectedValue)
                {
                    selectedItem = criControl;
                }
            }

            return result;
        }

        public static List<ComboBoxItem> CreateComboBoxItems_RMCalendarUsers()
        {
            return CreateComboBoxItems_RMCalendarUsers(0, out ComboBoxItem _);
        }

        /// <summary>
        /// Each calendar shows "(number) name", for example "(7) Team", and its ID is the user
        /// number as text, such as "7". This lets SetSelectedComboBoxValue(control, 7) find it. A
        /// null or empty calendar list gives an empty result.
        /// </summary>
        public static List<ComboBoxItem> CreateComboBoxItems_RMCalendarUsers(
            int selectedRMUserNumber, out ComboBoxItem selectedItem)
        {
            List<ComboBoxItem> result = new List<ComboBoxItem>();
            selectedItem = null;

            List<RMCalendarInfo> calendarInfos = RMCalendarHelper.GetCalendarInfos();

            if (calendarInfos != null && calendarInfos.Count > 0)
            {
                ComboBoxItem criControl = null;

                foreach (RMCalendarInfo calendarInfo in calendarInfos)
                {
                    criControl = new ComboBoxItem(
                        calendarInfo,
                        string.Format("({0}) {1}", calendarInfo.RMUserNumber, calendarInfo.Name),
                        calendarInfo.RMUserNumber.ToString());
                    result.Add(criControl);

                    // A later calendar with the same user number replaces an earlier match, so the
                    // last one wins.
                    if (calendarInfo.RMUserNumber == selectedRMUserNumber)
                        selectedItem = criControl;
                }
            }

            return result;
        }

        public static List<ComboBoxItem> CreateComboBoxItems_RMReferate()
        {
            return CreateComboBoxItems_RMReferate("", out ComboBoxItem _);
        }

        /// <summary>
        /// Referate are matched by exact, case-sensitive comparison of the Referat string. The
        /// default "" selects nothing unless some Referat is empty.
        /// </summary>
        public static List<ComboBoxItem> CreateComboBoxItems_RMReferate(
            string selectedReferat, out ComboBoxItem selectedItem)
        {
            #region Ergebnisvariable

            var result = new List<ComboBoxItem>();
            selectedItem = null ;

            #endregion

            #region RM-Referatsinformationen holen

            List<RMReferatShortInfo> referatInfos = RMHelper.GetRMReferatShortInfoList();

            #endregion

            #region Combobox-Items erstellen

            if (referatInfos != null && referatInfos.Count > 0)
            {
                ComboBoxItem criControl = null;

                foreach (RMReferatShortInfo referatInfo in referatInfos)
                {
                    // The text shows the Referat in parentheses before its account description,
                    // and the ID is the Referat itself.
                    criControl = new ComboBoxItem(referatInfo, $"({referatInfo.Referat}) {referatInfo.AccountDescription}", referatInfo.Referat);
                    result.Add(criControl);

                    if (referatInfo.Referat == selectedReferat)
                        selectedItem = criControl;
                }
            }

            #endregion

            return result;
        }

        public static List<ComboBoxItem> CreateComboBoxItems_RMReferenceShortcuts()
        {
            return CreateComboBoxItems_RMReferenceShortcuts("", out ComboBoxItem _);
        }

        public static List<ComboBoxItem> CreateComboBoxItems_RMReferenceShortcuts(
            string selectedShortcut, out ComboBoxItem selectedItem)
        {
            #region Ergebnisvariable

            var result = new List<ComboBoxItem>();
            selectedItem = null;

            #endregion

            #region RM-Referenzenkürzel-Kurzinformationen holen

            List<RMReferenceShortcutShortInfo> shortcutInfos = RMReferenceHelper.GetReferenceShortcutShortInfos();

            #endregion

            #region Combobox-Items erstellen

            if (shortcutInfos != null && shortcutInfos.Count > 0)
            {
                ComboBoxItem criControl = null;

                foreach (RMReferenceShortcutShortInfo shortcutInfo in shortcutInfos)
                {
                    // Display text comes from the shortcut info's own ToString(true, " "). The
                    // shortcut serves both as the ID and as the key compared with
                    // selectedShortcut.
                    criControl = new ComboBoxItem(shortcutInfo, shortcutInfo.ToString(true, " "), shortcutInfo.Shortcut);
                    result.Add(criControl);

                    if (shortcutInfo.Shortcut == selectedShortcut)
                        selectedItem = criControl;
                }
            }

            #endregion

            return result;
        }

        public static List<ComboBoxItem> CreateComboBoxItems_RMSBs()
        {
            return CreateComboBoxItems_RMSBs(0, false, out ComboBoxItem _);
        }

        public static List<ComboBoxItem> CreateComboBoxItems_RMSBs(bool includeAllSBItem)
        {
            return CreateComboBoxItems_RMSBs(0, includeAllSBItem, out ComboBoxItem _);
        }

        /// <summary>
        /// An empty or null SB list yields an empty result even when includeAllSBItem is set,
        /// because the "&lt;Alle&gt;" entry is created only inside the check below.
        /// </summary>
        public static List<ComboBoxItem> CreateComboBoxItems_RMSBs(
            int selectedRMUserNumber, bool includeAllSBItem, out ComboBoxItem selectedItem)
        {
            #region Ergebnisvariable

            var result = new List<ComboBoxItem>();
            selectedItem = null;

            #endregion

            #region RM-Benutzerkurzinformationen holen

            List<RMSBShortInfo> sbInfos = RMHelper.GetRMSBShortInfoList();

            #endregion

            #region Combobox-Items erstellen

            if (sbInfos != null && sbInfos.Count > 0)
            {
                ComboBoxItem criControl = null;

                if (includeAllSBItem)
                {
                    // The "<Alle>" entry is a synthetic RMSBShortInfo with user number -1 and ID
                    // "-1", placed first. Passing -1 as selectedRMUserNumber selects it.
                    criControl = new ComboBoxItem(
                        new RMSBShortInfo { RMUserNumber = -1, ShortCut = "", Name = "<Alle>" },
                        "<Alle>",
                        "-1");
                    result.Add(criControl);

                    if (selectedRMUserNumber == -1)
                        selectedItem = criControl;
                }

                foreach (RMSBShortInfo sbInfo in sbInfos)
                {
                    // The ID joins number and shortcut, so user 12 with shortcut "AB" gives
                    // "12@AB", and an ID lookup must use that combined form. Selection here
                    // compares only RMUserNumber.
                    criControl = new ComboBoxItem(
                        sbInfo,
                        $"{sbInfo.Name} ({sbInfo.ShortCut})",
                        $"{sbInfo.RMUserNumber}@{sbInfo.ShortCut}");
                    result.Add(criControl);

                    if (sbInfo.RMUserNumber == selectedRMUserNumber)
                        selectedItem = criControl;
                }
            }

            #endregion

            return result;
        }

        public static List<ComboBoxItem> CreateComboBoxItems_RMUsers()
        {
            return CreateComboBoxItems_RMUsers(0, out ComboBoxItem _);
        }

        public static List<ComboBoxItem> CreateComboBoxItems_RMUsers(int selectedRMUserNumber, out ComboBoxItem selectedItem)
        {
            #region Ergebnisvariable

            var result = new List<ComboBoxItem>();
            selectedItem = null;

            #endregion

            #region RM-Benutzerkurzinformationen holen

            List<RMUserShortInfo> userInfos = RMHelper.GetRMUserShortInfoList();

            #endregion

            #region Combobox-Items erstellen

            if (userInfos != null && userInfos.Count > 0)
            {
                ComboBoxItem criControl = null;

                foreach (RMUserShortInfo userInfo in userInfos)
                {
                    // The text is the user's name alone and the ID is the user number as text. If
                    // numbers repeat, the last matching user wins.
                    criControl = new ComboBoxItem(userInfo, userInfo.Name, userInfo.Number.ToString());
                    result.Add(criControl);

                    if (userInfo.Number == selectedRMUserNumber)
                        selectedItem = criControl;
                }
            }

            #endregion

            return result;
        }

        public static List<ComboBoxItem> CreateComboBoxItems_RMUsersWithRMODevices()
        {
            return CreateComboBoxItems_RMUsersWithRMODevices(0, out ComboBoxItem _);
        }

        public static List<ComboBoxItem> CreateComboBoxItems_RMUsersWithRMODevices(
            int selectedRMUserNumber, out ComboBoxItem selectedItem)
        {
            #region Ergebnisvariable

            var result = new List<ComboBoxItem>();
            selectedItem = null;

            #endregion

            #region RM-Benutzerkurzinformationen holen

            List<RMUserShortInfo> userInfos = RMHelper.GetRMUserShortInfoList();

            #endregion

            #region Combobox-Items erstellen

            if (userInfos != null && userInfos.Count > 0)
            {
                RMUserRMODevicePair pair = null;
                ComboBoxItem criControl = null;

                foreach (RMUserShortInfo userInfo in userInfos)
                {
                    // Creates one item per user and RMO device pair, so a user with three devices
                    // yields three items and a user with none yields none. Text and ID come from
                    // the pair's GetText and GetIDPair.
                    foreach (RMRMODeviceInfo deviceInfo in userInfo.RMODeviceInfos)
                    {
                        pair = new RMUserRMODevicePair(userInfo, deviceInfo);
                        criControl = new ComboBoxItem(pair, pair.GetText(), pair.GetIDPair());
                        result.Add(criControl);

                        // The null check keeps the first device of the selected user, unlike the
                        // other builders, where a later match overrides an earlier one.
                        if (selectedItem == null && userInfo.Number == selectedRMUserNumber)
                            selectedItem = criControl;
                    }
                }
            }

            #endregion

            return result;
        }

        public static List<ComboBoxItem> CreateComboBoxItems_String(string value)
        {
            // The single string is wrapped in a one-element array, and the default selection "" is
            // discarded.
            return CreateComboBoxItems_String(new string[] { value }, "", out ComboBoxItem _);
        }

        public static List<ComboBoxItem> CreateComboBoxItems_String(
            string value, string selectedValue, out ComboBoxItem selectedItem)
        {
            return CreateComboBoxItems_String(new string[] { value }, selectedValue, out selectedItem);
        }

        public static List<ComboBoxItem> CreateComboBoxItems_String(IEnumerable<string> values)
        {
            return CreateComboBoxItems_String(values, "", out ComboBoxItem _);
        }

        public static List<ComboBoxItem> CreateComboBoxItems_String(
            IEnumerable<string> values, string selectedValue, out ComboBoxItem selectedItem)
        {
            List<ComboBoxItem> result = new List<ComboBoxItem>();

            ComboBoxItem criControl = null;
            selectedItem = null;
            foreach (var value in values)
            {
                criControl = new ComboBoxItem(value);
                result.Add(criControl);

                // Matching compares StringValue with ordinary string equality, and the last equal
                // value wins.
                if (criControl.StringValue == selectedValue)
                {
                    selectedItem = criControl;
                }
            }

            return result;
        }

        public static ComboBoxItem FindComboBoxItem<TValue>(List<ComboBoxItem> allItems, TValue itemValue)
        {
            // Returns null when no item's Value equals itemValue. Equals is called on each item's
            // Value in list order.
            return allItems.FirstOrDefault(n => n.Value.Equals(itemValue));
        }

        public static TValue GetSelectedComboBoxValue<TValue>(ComboBox control)
        {
            // Yields default(TValue) when nothing is selected or the selection isn't a
            // ComboBoxItem. Otherwise the stored Value is cast, so TValue must match what the item
            // stores.
            return control.SelectedItem == null || !(control.SelectedItem is ComboBoxItem) ? default : (TValue)(control.SelectedItem as ComboBoxItem).Value;
        }

        public static void SetSelectedComboBoxValue(ComboBox control, Enum id)
        {
            // Converting the enum to its own type code turns it into its underlying integer, so
            // the lookup text is the number, such as "2", not the member name.
            SetSelectedComboBoxValue(control, Convert.ChangeType(id, id.GetTypeCode()).ToString());
        }

        public static void SetSelectedComboBoxValue(ComboBox control, int id)
        {
            SetSelectedComboBoxValue(control, id.ToString());
        }

        public static void SetSelectedComboBoxValue(ComboBox control, string id)
        {
            // Every entry in Items must be a ComboBoxItem, because foreach casts each one. The
            // first item whose ID equals id is selected, and with no match the current selection
            // is left unchanged.
            foreach (ComboBoxItem item in control.Items)
                if (item.ID == id)
                {
                    control.SelectedItem = item;
                    break;
                }
        }
    }
}
