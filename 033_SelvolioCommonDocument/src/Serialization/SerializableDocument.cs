/*
 * Wraps a live IDocument so it can be written with a data contract serializer while still acting
 * as that document. Every IDocument member forwards to the wrapped document. The only data member
 * is a snapshot of type Document, built from the wrapped document just before serialization. After
 * deserialization the snapshot is built back into a live document, that document becomes the
 * wrapped one, and the snapshot is dropped.
 */
using System.Drawing;
using System.Runtime.Serialization;

using Doc = Selvolio.Common.Document.Document;
using Core = Selvolio.Common.Document.Core;
using System;

namespace Selvolio.Common.Document.Serialization
{
    [DataContract()]
    public class SerializableDocument : Doc.IDocument, Doc.IDocumentPartBase
    {
        #region Wrapped Document

        /// <summary>
        /// Target of every forwarding member below. The constructor rejects null, and after
        /// deserialization it is replaced by the document built from the snapshot.
        /// </summary>
        Doc.IDocument Document { get; set; }

        /// <summary>
        /// Only this snapshot is written, under the key "content". BeforeSerialization fills it,
        /// and when reading, AfterDeserialization consumes it.
        /// </summary>
        [DataMember(Name = ("content"))]
        private Document ToSerialize { get; set; }

        #region Document.IDocumentPartBase

        /// <summary>
        /// These explicit implementations hand out the document's writable properties through the
        /// read-only IProperty view, so the same objects serve both interfaces.
        /// </summary>
        Doc.IProperty<float> Doc.IDocumentPartBase.FontSize => this.Document.FontSize;
        Doc.IProperty<string> Doc.IDocumentPartBase.FontName => this.Document.FontName;
        Doc.IProperty<Core.FontStyle> Doc.IDocumentPartBase.FontStyle => this.Document.FontStyle;
        Doc.IProperty<Core.LineStyle> Doc.IDocumentPartBase.UnderlineStyle => this.Document.UnderlineStyle;
        Doc.IProperty<Core.LineStyle> Doc.IDocumentPartBase.StrikeoutStyle => this.Document.StrikeoutStyle;
        Doc.IProperty<Core.TextAlignment> Doc.IDocumentPartBase.TextAlignment => this.Document.TextAlignment;
        Doc.IProperty<Core.Color> Doc.IDocumentPartBase.Foreground => this.Document.Foreground;
        Doc.IProperty<Core.Color> Doc.IDocumentPartBase.Background => this.Document.Background;
        Doc.IProperty<Core.Length> Doc.IDocumentPartBase.DefaultTabulator => this.Document.DefaultTabulator;
        Doc.IProperty<double> Doc.IDocumentPartBase.LineSpacing => this.Document.LineSpacing;

        #endregion

        #region Document.IDocumentPart

        public bool IsEmpty => this.Document.IsEmpty;

        public System.Collections.Generic.IEnumerable<Doc.IDocumentPartBase> Children => this.Document.Children;

        #endregion

        public Doc.IImage AddSignet(string file, Core.Length2D desiredSize) => this.Document.AddSignet(file, desiredSize);
        public Doc.IImage AddSignet(System.Drawing.Image image, Core.Length2D desiredSize) => this.Document.AddSignet(image, desiredSize);
        public void AddSignet(Doc.IImage image) => this.Document.AddSignet(image);
        public void RemoveSignet() => this.Document.RemoveSignet();

        public Doc.IParagraph AddParagraph() => this.Document.AddParagraph();
        public Doc.ITable AddTable(int columnCount) => this.Document.AddTable(columnCount);
        public Doc.IImage AddImage(string file, Core.Length2D desiredSize) => this.Document.AddImage(file, desiredSize);
        public Doc.IImage AddImage(System.Drawing.Image image, Core.Length2D desiredSize) => this.Document.AddImage(image, desiredSize);
        public Doc.IPageBreak AddPageBreak() => this.Document.AddPageBreak();
        public void Add(Doc.IDocumentPart documentPart) => this.Document.Add(documentPart);

        public Doc.IWriteableProperty<float> FontSize => this.Document.FontSize;
        public Doc.IWriteableProperty<string> FontName => this.Document.FontName;
        public Doc.IWriteableProperty<Core.FontStyle> FontStyle => this.Document.FontStyle;
        public Doc.IWriteableProperty<Core.LineStyle> UnderlineStyle => this.Document.UnderlineStyle;
        public Doc.IWriteableProperty<Core.LineStyle> StrikeoutStyle => this.Document.StrikeoutStyle;
        public Doc.IWriteableProperty<Core.TextAlignment> TextAlignment => this.Document.TextAlignment;
        public Doc.IWriteableProperty<Core.Color> Foreground => this.Document.Foreground;
        public Doc.IWriteableProperty<Core.Color> Background => this.Document.Background;
        public Doc.IWriteableProperty<Core.Length> DefaultTabulator => this.Document.DefaultTabulator;
        public Doc.IWriteableProperty<double> LineSpacing => this.Document.LineSpacing;

        public Doc.IDocumentSettings Settings => this.Document.Settings;
        public Doc.IMetadata Metadata => this.Document.Metadata;

        /// <summary>
        /// The setters write straight through to the wrapped document; nothing is kept on this
        /// wrapper.
        /// </summary>
        public Core.ShowInDocument ShowHeader { get => Document.ShowHeader; set => this.Document.ShowHeader = value; }
        public Doc.IFloatContainer Header => this.Document.Header;

        public Core.ShowInDocument ShowFooter { get => this.Document.ShowFooter; set => this.Document.ShowFooter = value; }
        public Doc.IFloatContainer Footer => this.Document.Footer;
        public Doc.IDocumentBody Body => this.Document.Body;

        public Doc.IImage Signet => this.Document.Signet;
        public bool PrintSignet => this.Document.PrintSignet;

        public Core.PaperMargins PaperMargins => this.Document.PaperMargins;

        /// <summary>
        /// Marked obsolete as an error, so any use fails to compile; both accessors throw
        /// NotImplementedException.
        /// </summary>
        [Obsolete("Use Settings.UseEvenOddPaging!", error: true)]
        public bool UseEvenOddPaging { get => throw new NotImplementedException(); set => throw new NotImplementedException(); }

        public Doc.IDocumentPartBase Parent => this.Document.Parent;
        public Doc.IDocument ParentDocument => this.Document.ParentDocument;

        #endregion

        public SerializableDocument(Doc.IDocument document)
        {
            this.Document = document ?? throw new System.ArgumentNullException(nameof(document));
        }

        #region Handling of serialization

        /// <summary>
        /// Rebuilds the snapshot from the wrapped document each time serialization starts, so edits
        /// made after an earlier write are included.
        /// </summary>
        [OnSerializing()] private void BeforeSerialization(StreamingContext streamingContext) => this.ToSerialize = new Document(this.Document);
        [OnDeserialized()]
        private void AfterDeserialization(StreamingContext streamingContext)
        {
            // The data contract serializer creates this object without running its constructor, so
            // Document stays null until Build turns the restored snapshot into a live document
            // here. The snapshot is cleared afterwards, leaving Document as the only holder of the
            // content.
            this.Document = this.ToSerialize.Build();
            this.ToSerialize = null;
        }

        #endregion
    }
}
