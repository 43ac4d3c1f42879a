/*
 * Holds the four ARGB channels of a colour as plain bytes so they can be written to JSON, built
 * from a core colour and turned back later.
 */
namespace Selvolio.Common.Document.Serialization
{
    using global::System.Runtime.Serialization;
    using Core = Selvolio.Common.Document.Core;

    [DataContract]
    internal class Color
    {
        /// <summary>
        /// EmitDefaultValue false drops a zero channel from the output; reading it back leaves the
        /// byte at zero, which is the same value.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Name = "a")]
        public byte A { get; set; }

        [DataMember(EmitDefaultValue = false, Name = "r")]
        public byte R { get; set; }

        [DataMember(EmitDefaultValue = false, Name = "g")]
        public byte G { get; set; }

        [DataMember(EmitDefaultValue = false, Name = "b")]
        public byte B { get; set; }

        public Color()
        {
        }
        
        public Color(byte a, byte r, byte g, byte b)
        {
            A = a;
            R = r;
            G = g;
            B = b;
        }
        
        /// <summary>
        /// Alpha is not set here and stays 0.
        /// </summary>
        public Color(byte r, byte g, byte b)
        {
            R = r;
            G = g;
            B = b;
        }

        public Color(Core.Color color)
            : this(color.A, color.R, color.G, color.B)
        {
        }

        public override string ToString()
        {
            return $"A: {this.A:X2}, R: {R:X2}, G: {G:X2}, B: {B:X2}";
        }
    }
}
