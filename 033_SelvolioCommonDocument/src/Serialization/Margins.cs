/*
 * Serializable form of four margin sides, each a Length, built either from four millimetre values
 * or from a Core.Margins. SerializationExtensions.ApplyTo writes it back onto a Core.Margins.
 */
using System.Runtime.Serialization;
using Newtonsoft.Json;

using Core = Selvolio.Common.Document.Core;

namespace Selvolio.Common.Document.Serialization
{
    [DataContract()]
    internal class Margins
    {
        [JsonProperty("l"), DataMember(Name = "left", EmitDefaultValue = false)] 
        public Length Left { get; set; }
        [JsonProperty("t"), DataMember(Name = "top", EmitDefaultValue = false)] 
        public Length Top { get; set; }
        [JsonProperty("r"), DataMember(Name = "right", EmitDefaultValue = false)] 
        public Length Right { get; set; }
        [JsonProperty("b"), DataMember(Name = "bottom", EmitDefaultValue = false)] 
        public Length Bottom { get; set; }

        public Margins()
        {
        }

        /// <summary>
        /// Unlike the Core.Margins overload, this one keeps zero sides as Length objects of 0 mm.
        /// </summary>
        public Margins(double left, double top, double right, double bottom)
        {
            Left = new Length(left);
            Top = new Length(top);
            Right = new Length(right);
            Bottom = new Length(bottom);
        }

        public Margins(Core.Margins margins)
        {
            // Zero sides become null so the data contract leaves them out, and ApplyTo reads a
            // missing side as zero again. A margin of left 0, top 5, right 0 and bottom 5 mm
            // therefore keeps only the top and bottom entries.
            Left = margins.Left != Core.Length.Zero ? new Length(margins.Left) : null;
            Right = margins.Right != Core.Length.Zero ? new Length(margins.Right) : null;
            Top = margins.Top != Core.Length.Zero ? new Length(margins.Top) : null;
            Bottom = margins.Bottom != Core.Length.Zero ? new Length(margins.Bottom) : null;
        }
    }
}
