/*
 * Holds one key with its modifier flags and formats them for display.
 */
using System.Windows.Input;

namespace Selvolio.RaComfoBox.View.SendKeys
{
    public class KeyPressInfo
    {
        public KeyPressInfo(Key key)
        {
            this.Key = key;
            this.Modifiers = ModifierKeys.None;
        }

        public KeyPressInfo(Key key, ModifierKeys modifierKeys)
        {
            this.Key = key;
            this.Modifiers = modifierKeys;
        }

        public Key Key { get; set; }
        public ModifierKeys Modifiers { get; set; }

        public override string ToString()
        {
            // Modifiers prefix the key with " + ", so Key.A with Control gives "Control + A", and
            // several flags print comma-separated, as in "Control, Shift + A".
            var result = Key.ToString();
            if (Modifiers != ModifierKeys.None)
            {
                result = Modifiers.ToString() + " + " + result;
            }

            return result;
        }
    }
}
