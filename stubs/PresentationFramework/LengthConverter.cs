// Stand-in for WPF's PresentationFramework under Mono (which has none): System.Windows.LengthConverter, own code.
using System.ComponentModel;
using System.Globalization;
using System.Reflection;

[assembly: AssemblyVersion("4.0.0.0")]

namespace System.Windows
{
    /// <summary>Converts a length with an optional unit (px, in, cm, pt) to device-independent pixels, 96 to the inch.</summary>
    public class LengthConverter : TypeConverter
    {
        public override object ConvertFrom(ITypeDescriptorContext context, CultureInfo culture, object value)
        {
            var text = ((string)value).Trim().ToLowerInvariant();
            double factor = 1.0;
            foreach (var unit in new[] { ("px", 1.0), ("in", 96.0), ("cm", 96.0 / 2.54), ("pt", 96.0 / 72.0) })
                if (text.EndsWith(unit.Item1)) { factor = unit.Item2; text = text.Substring(0, text.Length - 2); break; }
            return double.Parse(text, culture ?? CultureInfo.InvariantCulture) * factor;
        }
    }
}
