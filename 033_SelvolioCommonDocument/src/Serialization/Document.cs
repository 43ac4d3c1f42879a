/*
 * Root of the serialized form: the constructor snapshots a live IDocument's text properties,
 * header, footer, body, paper margins, settings, metadata and optional signet into data-contract
 * objects, and Build creates a fresh document through DocumentFactory and writes each stored piece
 * back into it. Only the signet may be missing; the constructor fills every other member. Body
 * parts go through DocumentPartFactory one by one, and their concrete types are kept in the JSON.
 */
namespace Selvolio.Common.Document.Serialization
{
    using global::System;
    using global::System.Collections.Generic;
    using Core;
    using Selvolio.Common.Document.Document;
    using Selvolio.Common.Document.Document.Implementation;
    using global::System.Runtime.Serialization;

    /// <summary>
    /// KnownTypes lists the concrete part types that may appear where a DocumentPart is declared,
    /// for serializers that resolve types through this attribute.
    /// </summary>
    [DataContract]
    [KnownType("KnownTypes")]
    internal class Document : DocumentPartBase
    {
        [DataMember(EmitDefaultValue = false, Name = "settings")]
        public DocumentSettings Settings { get; set; }

        [DataMember(EmitDefaultValue = false, Name = "metadata")]
        public Metadata Metadata { get; set; }

        [DataMember(EmitDefaultValue = false, Name = "showHeader")]
        public ShowInDocument ShowHeader { get; set; }

        [DataMember(EmitDefaultValue = false, Name = "header")]
        public FloatContainer Header { get; set; }

        [DataMember(EmitDefaultValue = false, Name = "showFooter")]
        public ShowInDocument ShowFooter { get; set; }

        [DataMember(EmitDefaultValue = false, Name = "footer")]
        public FloatContainer Footer { get; set; }

        [DataMember(EmitDefaultValue = false, Name = "body")]
        public DocumentBody Body { get; set; }

        [DataMember(EmitDefaultValue = false, Name = "paperMargins")]
        public PaperMargins PaperMargins { get; set; }

        [DataMember(EmitDefaultValue = false, Name = "signet")]
        public Image Signet { get; set; }

        public Document()
        {
        }

        public Document(IDocument document)
            : base(document)
        {
            ShowHeader = document.ShowHeader;
            Header = new FloatContainer(document.Header);
            ShowFooter = document.ShowFooter;
            Footer = new FloatContainer(document.Footer);
            Body = new DocumentBody(document.Body);
            PaperMargins = new PaperMargins(document.PaperMargins);
            Settings = new DocumentSettings(document.Settings);
            Metadata = new Metadata(document.Metadata);

            // The signet is optional; the Image constructor reads members of the image it is
            // given, so it is only called when one exists.
            if (document.Signet != null)
            {
                Signet = new Image(document.Signet);
            }
        }

        public IDocument Build()
        {
            IDocument document = DocumentFactory.CreateDocument();

            // Document derives from DocumentPartBase rather than DocumentPart, so its text
            // properties are applied here one by one and it carries no margins or padding; a
            // property missing from the JSON resets the target to its default with
            // ValueSource.Source.
            ApplyProperty(FontSize, document.FontSize);
            ApplyProperty(FontName, document.FontName);
            ApplyProperty(FontStyle, document.FontStyle);
            ApplyProperty(UnderlineStyle, document.UnderlineStyle);
            ApplyProperty(StrikeoutStyle, document.StrikeoutStyle);
            ApplyProperty(TextAlignment, document.TextAlignment);
            ApplyProperty(Foreground, document.Foreground);
            ApplyProperty(Background, document.Background);
            ApplyProperty(DefaultTabulator, document.DefaultTabulator);

            document.ShowHeader = ShowHeader;
            Header.ApplyTo(document.Header);
            document.ShowFooter = ShowFooter;
            Footer.ApplyTo(document.Footer);
            PaperMargins.ApplyTo(document.PaperMargins);
            Settings.ApplyTo(document.Settings);
            Metadata.ApplyTo(document.Metadata);
            if (Signet != null)
            {
                // The stored image is rebuilt from its raw bytes and attached with AddSignet.
                IImage image = Signet.Build();
                document.AddSignet(image);
            }

            Body.ApplyTo(document.Body);

            return document;
        }

        private static Type[] KnownTypes()
        {
            return new Type[]
            {
                typeof(Table),
                typeof(Paragraph),
                typeof(TextContainer),
                typeof(Image),
                typeof(PageNumber),
            };
        }
    }
}
