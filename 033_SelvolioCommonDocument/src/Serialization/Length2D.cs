/*
 * Serializable pair of lengths for a two-dimensional size, built from a Core.Length2D.
 * AsCoreLength2D turns it back and reads a missing X or Y as zero.
 */
using System.Runtime.Serialization;

namespace Selvolio.Common.Document.Serialization
{
    [DataContract()]
    internal class Length2D
    {
        [DataMember(Name = "x", EmitDefaultValue = false)]
        public Length X { get; set; }
        [DataMember(Name = "y", EmitDefaultValue = false)]
        public Length Y { get; set; }

        public Length2D()
        {
        }

        public Length2D(Core.Length2D length2D)
        {
            X = new Length(length2D.X);
            Y = new Length(length2D.Y);
        }
    }
}
