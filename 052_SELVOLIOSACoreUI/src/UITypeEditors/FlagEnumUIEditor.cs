/*
 * Drop-down editor for flag enum properties in a property grid, plus an item type that pairs an
 * int value with a caption. EditValue converts the current value to the property's enum type,
 * passes it to a FlagCheckedListBox, shows that as a drop-down and returns its EnumValue
 * afterwards.
 */
using System.Drawing.Design;
using System;
using System.Windows.Forms.Design;
using System.Windows.Forms;
using System.ComponentModel;

namespace SELVOLIO.SA.Core.UI.UITypeEditors
{
    public class FlagEnumUIEditor : UITypeEditor
        {
            /// <summary>
            /// Created once per editor and reused for every edit.
            /// </summary>
            private FlagCheckedListBox _flagEnumCB;

            public FlagEnumUIEditor()
            {
                _flagEnumCB = new FlagCheckedListBox();
                _flagEnumCB.BorderStyle = BorderStyle.None;
            }

            public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object value)
            {
                // Without a context, instance, provider or editor service the method returns null.
                if (context != null && context.Instance != null && provider != null)
                {
                    IWindowsFormsEditorService edSvc = (IWindowsFormsEditorService)provider.GetService(typeof(IWindowsFormsEditorService));
                    if (edSvc != null)
                    {
                        Enum eunm = (Enum)Convert.ChangeType(value, context.PropertyDescriptor.PropertyType);
                        _flagEnumCB.EnumValue = eunm;
                        // DropDownControl returns only after the drop-down closes, so the value
                        // read next is the edited one.
                        edSvc.DropDownControl(_flagEnumCB);

                        return _flagEnumCB.EnumValue;
                    }
                }
                return null;
            }


            public override UITypeEditorEditStyle  GetEditStyle(ITypeDescriptorContext context)
            {
                return UITypeEditorEditStyle.DropDown;
            }
        }


    public class FlagCheckedListBoxItem
    {
        public int _value;
        public string _caption;

        public FlagCheckedListBoxItem(int v, string c)
        {
            _value = v;
            _caption = c;
        }

        public bool IsFlag
        {
            get
            {
                // True when at most one bit is set: 4 & 3 = 0 gives true, 6 & 5 = 4 gives false,
                // and 0 also gives true.
                return (_value & (_value - 1)) == 0;
            }
        }

        public bool IsMemberFlag(FlagCheckedListBoxItem composite)
        {
            // True when this is a single-bit value whose bit is also set in the composite, e.g. 4
            // in 6; a value of 0 counts as a member of any composite.
            return IsFlag && (_value & composite._value) == _value;
        }

        public override string ToString()
        {
            return _caption;
        }
    }
}
