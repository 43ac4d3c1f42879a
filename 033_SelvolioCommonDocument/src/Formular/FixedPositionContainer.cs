/*
 * A concrete container with ContainerBase's placement and nothing added.
 */
namespace Selvolio.Common.Document.Formular
{
    public class FixedPositionContainer : ContainerBase
    {
        public FixedPositionContainer()
        {
        }
    }
}
