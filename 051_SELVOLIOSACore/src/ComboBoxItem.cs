/*
 * Item for list controls that pairs a display Text with a Value and an ID, and each constructor
 * also fills the typed IntValue or StringValue that matches its input.
 */
using System;

namespace SELVOLIO.SA.Core
{
    public class ComboBoxItem
    {
        public string ID { get; set; }
        public string Text { get; set; }
        public object Value { get; set; }
        public int IntValue { get; set; }
        public string StringValue { get; set; }

        public ComboBoxItem()
        {
        }

        /// <summary>
        /// For 5 and "Five", Value is a boxed 5, ID is "5" and IntValue is 5.
        /// </summary>
        public ComboBoxItem(int value, string text)
            : this((object)value, text, value.ToString())
        {
            IntValue = value;
        }

        public ComboBoxItem(string text)
            : this((object)text, text, text)
        {
            StringValue = text;
        }

        public ComboBoxItem(Enum value)
            : this(value, EnumHelper.GetEnumDescription(value))
        {
        }

        public ComboBoxItem(Enum value, string text)
        {
            Value = value;
            // The unboxing cast needs an enum whose underlying type is int, and ID is that number
            // as text.
            IntValue = (int)Convert.ChangeType(value, value.GetTypeCode());
            Text = text;
            ID = IntValue.ToString();
        }

        public ComboBoxItem(object value, string text, string id)
        {
            Value = value;
            Text = text;
            ID = id;
        }

        public override string ToString()
        {
            // Controls display this, and a null Text shows as empty.
            return (Text ?? "");
        }
    }
}
