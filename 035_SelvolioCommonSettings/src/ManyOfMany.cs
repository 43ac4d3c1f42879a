using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Selvolio.Common.Settings.Events;

// ReSharper disable once CheckNamespace
namespace Selvolio.Common.Settings;

/// <summary>
/// Einstellung mit vordefinierten Auswahlmöglichkeiten, bei welcher mehrere simultan ausgewählt werden dürfen.
/// </summary>
/// <typeparam name="T">
/// Der Datentyp der Auswahlmöglichkeiten / Werte.
/// </typeparam>
public sealed class ManyOfMany<T>: CollectionSetting<T, IEnumerable<T>>, IManyOfMany
{
    /// <inheritdoc/>
    event EventHandler<ChangingEventArgs<IEnumerable>> ISetting<IEnumerable>.ValueChanging
    {
        // The non-generic ValueChanging cannot be bridged to the typed event, so subscribing or
        // unsubscribing through ISetting<IEnumerable> always throws.
        add => throw new NotSupportedException();
        remove => throw new NotSupportedException();
    }

    /// <inheritdoc/>
    IEnumerable ISetting<IEnumerable>.Value
    {
        get => Value;
        // Null is passed through as null, which RefineValue turns into an empty selection;
        // non-null elements are cast to T, so an element of another type throws
        // InvalidCastException while the sequence is enumerated.
        set => Value = value?.Cast<T>();
    }
    /// <summary>
    /// Initialisiert eine neue Instanz von <see cref="ManyOfMany{T}"/> mit den angegebenen Daten.
    /// </summary>
    /// <param name="label">
    /// Name der Einstellung.
    /// </param>
    /// <param name="initialItems">
    /// Einstiegswerte der wählbaren Einträge.
    /// </param>
    /// <param name="initialValue">
    /// Einstiegswert der ausgewählten Auswahlmöglichkeiten / Werten.
    /// </param>
    /// <param name="description">
    /// Beschreibung der Einstellung.
    /// </param>
    /// <param name="itemToStringConverter">
    /// Konvertierungsfunktion von Wert zu Zeichenkette.
    /// </param>
    public ManyOfMany(string label = ""
                    , IEnumerable<T> initialItems = null
                    , IEnumerable<T> initialValue = null
                    , string description = ""
                    , Func<T, string> itemToStringConverter = null)
        : base(label, initialItems, initialValue, description, itemToStringConverter)
    {}

    /// <inheritdoc/>
    public override void ApplyState(IState state)
    {
        this.ApplyCollectionSettingState(state);
    }

    /// <inheritdoc/>
    public override IState GetState()
    {
        return this.GetCollectionSettingState();
    }

    /// <inheritdoc/>
    protected override bool IsNewValueValid(IEnumerable<T> value)
    {
        if (value != null)
        {
            // Every selected value must be one of the offered Items; e.g. Items {a, b} rejects a
            // selection {a, c} as a whole.
            IEnumerable<T> values = value;
            // Guards against a null Items sequence so Except does not throw.
            IEnumerable<T> items = Items ?? Enumerable.Empty<T>();
            // Except works on distinct values, so duplicates in the selection are not rejected
            // here.
            if (values.Except(items).Any())
            {
                return false;
            }
        }

        return base.IsNewValueValid(value);
    }

    /// <inheritdoc/>
    protected override IEnumerable<T> RefineValue(IEnumerable<T> value)
    {
        //Wird der Value von außen auf null gesetzt, soll stattdessen der Value auf eine leere Liste gesetzt werden.
        if (value == null)
        {
            // Value is never stored as null: a null assignment becomes an empty sequence.
            return Enumerable.Empty<T>();
        }

        return base.RefineValue(value);
    }

    /// <inheritdoc/>
    protected override void RemoveInvalidItems()
    {
        // After an item is removed, selected values that are no longer offered are dropped.
        if (Value.Any())
        {
            // ToArray fixes the filtered result at this moment; without it the stored sequence
            // would re-evaluate against Items lazily on every read. The trailing Select hides the
            // array so callers cannot cast back and modify it.
            Value = Value.Where(x => Items.Contains(x)).ToArray().Select(x => x);
        }
    }

    #region Nested type: MementoState

    /// <summary>
    /// Hält den Status der Einstellung fest.
    /// </summary>
    private class MementoState: IState
    {
        #region Properties

        /// <summary>
        /// Gibt die ursprüngliche Quelle des Queuing-Status zurück.
        /// </summary>
        /// <remarks>
        /// Diese Eigenschaft wird genutzt, um zu verhindern, dass ein Queuing-Status von einem falschen
        /// Objekt eingespielt wird.
        /// </remarks>
        public object Origin { get; }

        /// <summary>
        /// Gibt den wählbaren Einträge der Auswahl zurück.
        /// </summary>
        /// <value>
        /// Die Auswahl-Einträge.
        /// Niemals null.
        /// </value>
        public List<T> Items { get; }

        /// <summary>
        /// Gibt die vollständige Auswahl zurück.
        /// </summary>
        /// <value>
        /// Die aktuelle Auswahl.
        /// Niemals null.
        /// </value>
        public List<T> Value { get; }

        #endregion

        #region Construction

        /// <summary>
        /// Initialisiert eine neue Instanz von <see cref="MementoState"/> mit den angegebenen Daten.
        /// </summary>
        /// <param name="items">
        /// Auswahl-Einträge.
        /// </param>
        /// <param name="value">
        /// Auswahl-Items.
        /// </param>
        public MementoState(List<T> items, List<T> value, object origin)
        {
            Items = items;
            Value = value;
            Origin = origin;
        }
        #endregion
    }

    #endregion
}
