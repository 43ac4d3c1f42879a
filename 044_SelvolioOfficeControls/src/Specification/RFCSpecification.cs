using System.Collections.Generic;

namespace Selvolio.Office.Controls
{
    /// <summary>
    /// The specification of a formatted text field (RFC) of the word processor: its output format, the input elements it
    /// offers (memo fields, single boxes, each bound to a database field) and the one chosen. A part derives its own
    /// specification from it (010's mdeRFCSpecification) and fills the list in its constructor.
    /// </summary>
    public abstract class RFCSpecification
    {
        /// <summary>The .NET format string for a value of the field, e.g. "{0: #0.0}".</summary>
        protected string formatexpression = string.Empty;

        /// <summary>The input elements the specification offers.</summary>
        protected ElementSpecificationList specifications = new ElementSpecificationList();

        /// <summary>The element chosen by default.</summary>
        protected ElementSpecification currentspecification;

        /// <summary>Margins of the field's output.</summary>
        public SpecificationFormat Format { get; } = new SpecificationFormat();

        /// <summary>Whether a derived specification keeps its format settings; the base keeps none.</summary>
        public virtual bool canStoreFormat
        {
            get { return false; }
        }
    }

    /// <summary>The margins of a specification's output.</summary>
    public class SpecificationFormat
    {
        public int MarginTop { get; set; }
        public int MarginBottom { get; set; }
        public int MarginLeft { get; set; }
        public int MarginRight { get; set; }
    }

    /// <summary>One input element of a specification, bound to a database field.</summary>
    public abstract class ElementSpecification
    {
        public string Name { get; set; }
        public object Tag { get; set; }

        /// <summary>The database column the element reads and writes.</summary>
        public string DataField { get; set; }

        /// <summary>The text shown for the database field.</summary>
        public string DBFieldText { get; private set; }

        public void SetDBFieldText(string text)
        {
            DBFieldText = text;
        }
    }

    /// <summary>The elements of a specification, in the order they are offered.</summary>
    public class ElementSpecificationList : List<ElementSpecification>
    {
    }

    /// <summary>A multi-line text element.</summary>
    public class TextFormat_MemoField : ElementSpecification
    {
    }

    /// <summary>A one-line input box; InputType names the kind of value it takes.</summary>
    public class TextFormat_SingleBox : ElementSpecification
    {
        public object InputType { get; set; }
    }
}
