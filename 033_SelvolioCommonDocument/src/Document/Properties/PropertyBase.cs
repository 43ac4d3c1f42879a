/*
 * Holds a property value that can follow the same property on the owner's parent, be computed from
 * the parent's value, or override it. The selector finds the matching property on the parent, and
 * ActualValue reads that property's ActualValue in turn. Resolution therefore climbs the parent
 * chain until it reaches a part with no parent or a property whose source is Absolute.
 */
using System;
using Selvolio.Common.Document.Core;

namespace Selvolio.Common.Document.Document.Properties
{
    internal class PropertyBase<T> : IWriteableProperty<T>, IProperty<T>
    {
        protected T _value;
        protected readonly Func<IDocumentPartBase, IProperty<T>> _propertySelector;
        protected readonly Func<T, T, T> _getRelativeValue;

        public IDocumentPartBase Owner { get; }
        public T Value
        {
            get { return _value; }
            set 
            {
                // Writing a value while in Source mode, or when no relative function exists,
                // switches the property to Absolute so the new value takes effect. Relative mode
                // keeps its mode, so the written value becomes the new offset.
                if(ValueSource == ValueSource.Source || _getRelativeValue == null)
                {
                    ValueSource = ValueSource.Absolute;
                } 
                _value = value; 
            }
        }
        T IProperty<T>.Value => _value;
        public ValueSource ValueSource { get; set; }
        ValueSource IProperty<T>.ValueSource => ValueSource;

        public T ActualValue => GetActualInternal();

        /// <summary>
        /// Unlike the Value setter, this writes value and mode together with no automatic switch to
        /// Absolute.
        /// </summary>
        public void Set(T value, ValueSource valueSource = ValueSource.Absolute)
        {
            _value = value;
            ValueSource = valueSource;
        }
        public bool CanUseRelativeValue => _getRelativeValue != null && Owner.Parent != null;
        /// <summary>
        /// The constructor rejects a null selector, so in practice this depends only on whether the
        /// owner has a parent.
        /// </summary>
        public bool CanUseSourceValue => _propertySelector != null && Owner.Parent != null;

        public PropertyBase(IDocumentPartBase owner, Func<IDocumentPartBase, IProperty<T>> propertySelector, Func<T, T, T> getRelativeValue = null, IDocumentPartBase source = null, ValueSource valueSource = ValueSource.Source, T initialValue = default(T))
        {
            Owner = owner ?? throw new ArgumentNullException(nameof(owner));
            _propertySelector = propertySelector ?? throw new ArgumentNullException(nameof(propertySelector));
            _getRelativeValue = getRelativeValue;
            ValueSource = valueSource;
            _value = initialValue;
        }
        protected T GetActualInternal()
        {
            // With no parent, the stored Value is returned whatever ValueSource says.
            if (!CanUseSourceValue) return Value;
            switch (ValueSource)
            {
                case ValueSource.Source:
                    return _propertySelector(Owner.Parent).ActualValue;
                case ValueSource.Relative:
                    // Relative mode without a relative function falls back to the parent's value,
                    // not to the stored Value.
                    if (!CanUseRelativeValue) return _propertySelector(Owner.Parent).ActualValue;
                    // Example: with (a, b) => a + b, a parent actual value of 10 and a stored
                    // Value of 2, the result is 12.
                    return _getRelativeValue(_propertySelector(Owner.Parent).ActualValue, Value);
                case ValueSource.Absolute:
                    return Value;
                default:
                    throw new NotImplementedException();
            }
        }
    }
}
