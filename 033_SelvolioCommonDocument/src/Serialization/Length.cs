/*
 * Carries a length in millimetres as a plain double for serialization, built either from a raw
 * value or from a Core.Length. JSON uses the short key "mm"; under the data contract a value of 0
 * is left out and reads back as 0.
 */
using System.Runtime.Serialization;
using Newtonsoft.Json;

using Core = Selvolio.Common.Document.Core;

namespace Selvolio.Common.Document.Serialization
{
    [DataContract()]
    internal class Length
    {
        [JsonProperty("mm"), DataMember(Name = "inMilliMeter", EmitDefaultValue = false)]
        public double InMilliMeter { get; set; }

        public Length()
        {
        }

        public Length(double inMillimeter)
        {
            InMilliMeter = inMillimeter;
        }

        public Length(Core.Length length)
        {
            InMilliMeter = (double)length.InMillimeter;
        }

        public override string ToString()
        {
            return $"{InMilliMeter} mm";
        }
    }
}
