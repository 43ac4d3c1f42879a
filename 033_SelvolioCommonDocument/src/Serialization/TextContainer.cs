/*
 * Serializable text container: the shared part state plus an optional list of tab stops and the
 * ordered texts. The ITextContainer constructor captures them, and ApplyTo rebuilds them on a
 * target in stored order. Paragraph reuses both.
 */
using System.Collections.Generic;
using System.Linq;
using System.Runtime.Serialization;

using Doc = Selvolio.Common.Document.Document;

namespace Selvolio.Common.Document.Serialization
{
    [DataContract()]
    internal class TextContainer : DocumentPart
    {
        [DataMember(Name = "tabstops", EmitDefaultValue = false)]
        public List<TabStop> Tabstops { get; set; }

        [DataMember(Name = "texts", EmitDefaultValue = false)]
        public List<Text> Texts { get; set; }

        public TextContainer()
        {
        }

        public TextContainer(Doc.ITextContainer textContainer) : base(textContainer)
        {
            // No tab stops gives null rather than an empty list, so the entry is left out and
            // ApplyTo then adds none.
            Tabstops = textContainer.TabStops.Any() ? textContainer.TabStops.Select(t => new TabStop(t)).ToList() : null;
            this.Texts = textContainer.Texts.Select(t => new Text(t)).ToList();
        }

        public Doc.ITextContainer Build()
        {
            Doc.ITextContainer textContainer = Doc.Implementation.DocumentFactory.CreateTextContainer();
            this.ApplyTo(textContainer);
            return textContainer;
        }

        public void ApplyTo(Doc.ITextContainer textContainer)
        {
            this.ApplyTo((Doc.IWriteableDocumentPart)textContainer);
            Tabstops?.ForEach(t => textContainer.AddTabStop(t.Build()));
            // Each text is appended with AddText and filled afterwards, so the stored order
            // becomes the order in the target.
            foreach (Text text in this.Texts)
            {
                Doc.IText addedText = textContainer.AddText();
                text.ApplyTo(addedText);
            }
        }
    }
}
