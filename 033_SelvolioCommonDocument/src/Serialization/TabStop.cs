/*
 * Serializable tab stop with its position as a Length and its Core.TabulatorStyle. Build turns it
 * back into a Core.TabStop.
 */
using System.Runtime.Serialization;
using Core = Selvolio.Common.Document.Core;

namespace Selvolio.Common.Document.Serialization
{
    [DataContract()]
    internal class TabStop
    {
        [DataMember(Name = "location", EmitDefaultValue = false)] 
        public Length Location { get; set; }

        [DataMember(Name = "style", EmitDefaultValue = false)] 
        public Core.TabulatorStyle Style { get; set; }

        public TabStop()
        {
        }

        public TabStop(Core.TabStop tabStop)
        {
            Location = new Length(tabStop.Location);
            Style = tabStop.Style;
        }

        /// <summary>
        /// A missing location becomes 0 mm through AsCoreLength.
        /// </summary>
        public Core.TabStop Build() => new Core.TabStop(this.Location.AsCoreLength(), Style);
    }
}
