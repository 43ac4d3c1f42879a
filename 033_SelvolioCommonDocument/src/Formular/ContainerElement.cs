/*
 * Records where one element sits in a container. The element is fixed and cannot be null. The
 * location defaults to the origin and can be moved later.
 */
using System;

namespace Selvolio.Common.Document.Formular
{
    public class ContainerElement
    {
        public Core.Length2D Location { get; set; }
        public IElement Element { get; }

        public ContainerElement(IElement element)
            : this(element, Core.Length2D.Zero)
        {

        }

        public ContainerElement(IElement element, Core.Length2D location)
        {
            this.Location = location;
            this.Element = element ?? throw new ArgumentNullException(nameof(element));
        }
    }

}
