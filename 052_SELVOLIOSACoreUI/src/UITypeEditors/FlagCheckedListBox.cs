using System;
using System.Windows.Forms;

namespace SELVOLIO.SA.Core.UI.UITypeEditors
{
    /// <summary>
    /// Checked list of the members of a [Flags] enum, as FlagEnumUIEditor drops it down. Checking a
    /// composite member checks its flags; the value is the combination of the checked items.
    /// </summary>
    public class FlagCheckedListBox : CheckedListBox
    {
        private Type _enumType;
        private bool _updating;

        public FlagCheckedListBox()
        {
            CheckOnClick = true;
        }

        public Enum EnumValue
        {
            get
            {
                return _enumType == null ? null : (Enum)Enum.ToObject(_enumType, GetCurrentValue());
            }
            set
            {
                _enumType = value.GetType();
                Items.Clear();
                foreach (object member in Enum.GetValues(_enumType))
                    Items.Add(new FlagCheckedListBoxItem(Convert.ToInt32(member), Enum.GetName(_enumType, member)));
                UpdateCheckedItems(Convert.ToInt32(value));
            }
        }

        public int GetCurrentValue()
        {
            int sum = 0;
            for (int i = 0; i < Items.Count; i++)
                if (GetItemChecked(i))
                    sum |= ((FlagCheckedListBoxItem)Items[i])._value;
            return sum;
        }

        /// <summary>
        /// Checks each item whose bits are all set in value; the zero item only when value is 0.
        /// </summary>
        protected void UpdateCheckedItems(int value)
        {
            _updating = true;
            for (int i = 0; i < Items.Count; i++)
            {
                int itemValue = ((FlagCheckedListBoxItem)Items[i])._value;
                SetItemChecked(i, itemValue == 0 ? value == 0 : (itemValue & value) == itemValue);
            }
            _updating = false;
        }

        protected override void OnItemCheck(ItemCheckEventArgs e)
        {
            base.OnItemCheck(e);
            if (_updating)
                return;
            FlagCheckedListBoxItem item = (FlagCheckedListBoxItem)Items[e.Index];
            int value = GetCurrentValue();
            if (e.NewValue == CheckState.Checked)
                value = item._value == 0 ? 0 : value | item._value;
            else
                value &= ~item._value;
            BeginInvokeUpdate(value);
        }

        private void BeginInvokeUpdate(int value)
        {
            // ItemCheck fires before the item's own state changes: apply the combination after it.
            if (IsHandleCreated)
                BeginInvoke(new Action<int>(UpdateCheckedItems), value);
            else
                UpdateCheckedItems(value);
        }
    }
}
