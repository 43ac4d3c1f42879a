/*
 * Captures the nine inheritable text properties of a part, each with its value source, and writes
 * them back. GetPropertyOrNull turns a property that still holds its type default with
 * ValueSource.Source into null so it is left out of the JSON, and ApplyProperty turns a null back
 * into that default with ValueSource.Source, so such a property round-trips without being stored.
 * Colours and lengths have their own overloads because their serializable form differs from the
 * core type.
 */
namespace Selvolio.Common.Document.Serialization
{
    using Core;
    using Selvolio.Common.Document.Document;
    using Selvolio.Common.Document.Document.Implementation;
    using global::System.Runtime.Serialization;

    [DataContract]
    internal class DocumentPartBase
    {
        /// <summary>
        /// Each property pairs a value with its ValueSource; null stands for the default value from
        /// Source.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Name = "fontSize")]
        public Property<float> FontSize { get; set; }

        [DataMember(EmitDefaultValue = false, Name = "fontName")]
        public Property<string> FontName { get; set; }

        [DataMember(EmitDefaultValue = false, Name = "fontStyle")]
        public Property<FontStyle> FontStyle { get; set; }

        [DataMember(EmitDefaultValue = false, Name = "underlineStyle")]
        public Property<LineStyle> UnderlineStyle { get; set; }

        [DataMember(EmitDefaultValue = false, Name = "strikeoutStyle")]
        public Property<LineStyle> StrikeoutStyle { get; set; }

        [DataMember(EmitDefaultValue = false, Name = "textAlignment")]
        public Property<TextAlignment> TextAlignment { get; set; }

        [DataMember(EmitDefaultValue = false, Name = "foreground")]
        public Property<Color> Foreground { get; set; }

        [DataMember(EmitDefaultValue = false, Name = "background")]
        public Property<Color> Background { get; set; }

        [DataMember(EmitDefaultValue = false, Name = "defaultTabulator")]
        public Property<Length> DefaultTabulator { get; set; }

        public DocumentPartBase()
        {
        }

        public DocumentPartBase(IDocumentPartBase documentPartBase)
        {
            FontSize = GetPropertyOrNull(documentPartBase.FontSize);
            FontName = GetPropertyOrNull(documentPartBase.FontName);
            FontStyle = GetPropertyOrNull(documentPartBase.FontStyle);
            UnderlineStyle = GetPropertyOrNull(documentPartBase.UnderlineStyle);
            StrikeoutStyle = GetPropertyOrNull(documentPartBase.StrikeoutStyle);
            TextAlignment = GetPropertyOrNull(documentPartBase.TextAlignment);
            Foreground = GetPropertyOrNull(documentPartBase.Foreground);
            Background = GetPropertyOrNull(documentPartBase.Background);
            DefaultTabulator = GetPropertyOrNull(documentPartBase.DefaultTabulator);
        }

        protected void ApplyPropertiesTo(IWriteableDocumentPart documentPart)
        {
            ApplyProperty(FontSize, documentPart.FontSize);
            ApplyProperty(FontName, documentPart.FontName);
            ApplyProperty(FontStyle, documentPart.FontStyle);
            ApplyProperty(UnderlineStyle, documentPart.UnderlineStyle);
            ApplyProperty(StrikeoutStyle, documentPart.StrikeoutStyle);
            ApplyProperty(TextAlignment, documentPart.TextAlignment);
            ApplyProperty(Foreground, documentPart.Foreground);
            ApplyProperty(Background, documentPart.Background);
            ApplyProperty(DefaultTabulator, documentPart.DefaultTabulator);
        }

        /// <summary>
        /// Foreground and Background pair a serialization Color with a Core.Color target, so no
        /// single T fits this method and the Color overload below is the one used; DefaultTabulator
        /// likewise goes to the Length overload.
        /// </summary>
        protected static void ApplyProperty<T>(Property<T> source, IWriteableProperty<T> target)
        {
            // A missing property, for example fontSize absent from the JSON, sets the target to
            // default(T), here 0, with ValueSource.Source, matching what GetPropertyOrNull
            // dropped.
            if (source == null)
            {
                target.Set(default(T), ValueSource.Source);
                return;
            }

            target.Set(source.Value, source.ValueSource);
        }

        protected static void ApplyProperty(Property<Color> source, IWriteableProperty<Core.Color> target)
        {
            if (source == null)
            {
                target.Set(default(Core.Color), ValueSource.Source);
                return;
            }

            // The stored byte-based colour is turned back into a core colour before it is set.
            target.Set(source.Value.AsCoreColor(), source.ValueSource);
        }

        protected static void ApplyProperty(Property<Length> source, IWriteableProperty<Core.Length> target)
        {
            if (source == null)
            {
                // A missing length becomes Core.Length.Zero rather than default(T).
                target.Set(Core.Length.Zero, ValueSource.Source);
                return;
            }

            target.Set(source.Value.AsCoreLength(), source.ValueSource);
        }

        protected static Property<T> GetPropertyOrNull<T>(IProperty<T> property)
        {
            // Both conditions must hold: a value equal to the default but set from another source
            // is still stored, so its source is kept. Example: FontSize 0 from Source gives null,
            // while FontSize 0 from a source other than Source gives a Property.
            if (
                property.ValueSource == ValueSource.Source
                && object.Equals(property.Value, default(T)))
            {
                return null;
            }

            return new Property<T>(property);
        }

        protected static Property<Color> GetPropertyOrNull(IProperty<Core.Color> property)
        {
            if (
                property.ValueSource == ValueSource.Source
                && object.Equals(property.Value, default(Core.Color)))
            {
                return null;
            }

            return new Property<Color>(new Color(property.Value), property.ValueSource);
        }

        protected static Property<Length> GetPropertyOrNull(IProperty<Core.Length> property)
        {
            // A length is compared with a new Core.Length and, when kept, stored as a plain
            // millimetre value taken from InMillimeter.
            if (
                property.ValueSource == ValueSource.Source
                && object.Equals(property.Value, new Core.Length()))
            {
                return null;
            }

            return new Property<Length>(new Length(
                    (double)property.Value.InMillimeter),
                    property.ValueSource);
        }
    }
}
