/*
 * Makes a property's value and value source settable, and Set assigns both in one call with
 * Absolute as the default source.
 */
namespace Selvolio.Common.Document.Document
{
    public interface IWriteableProperty<T> : IProperty<T>
    {
        /// <summary>
        /// The new modifier hides the read-only members of IProperty, so an implementation must
        /// serve both declarations.
        /// </summary>
        new Core.ValueSource ValueSource
        {
            get;
            set;
        }

        new T Value
        {
            get;
            set;
        }

        void Set(T value, Core.ValueSource valueSource = Core.ValueSource.Absolute);
    }
}
