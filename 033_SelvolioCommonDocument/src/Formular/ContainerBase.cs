/*
 * Collects elements at explicit locations inside a padded, bordered area, storing each as a
 * ContainerElement in insertion order. All Add overloads end in the Length2D one, and the plain
 * Add uses the origin. ContainerBorder pairs an optional color with a thickness.
 */
using Selvolio.Common.Document.Core;
using System.Collections.Generic;

namespace Selvolio.Common.Document.Formular
{
    public abstract class ContainerBase : IElement, IBorder
    {
        private readonly List<ContainerElement> _content = new List<ContainerElement>();

        public IEnumerable<ContainerElement> Content
        {
            // Unlike Column.Elements, this returns the list instance itself.
            get { return _content; }
        }

        public void Add(IElement element, Length2D location)
        {
            _content.Add(new ContainerElement(element, location));
        }

        public void Add(IElement element, Length x, Length y)
        {
            this.Add(element, new Length2D(x, y));
        }

        public void Add(IElement element)
        {
            this.Add(element, Length2D.Zero);
        }

        public Margins Padding { get; } = new Margins();

        public ContainerBorder Border { get; } = new ContainerBorder();
    }

    public class ContainerBorder
    {
        /// <summary>
        /// Nullable, so it stays null until a color is assigned.
        /// </summary>
        public Color? Color { get; set; }

        public Core.Length Thickness { get; set; }
    }
}
