using System;
using System.Linq;
using Selvolio.Common.Settings.Events;

// ReSharper disable once CheckNamespace
namespace Selvolio.Common.Settings;

/// <summary>
/// Einstellung mit vordefinierten Auswahlmöglichkeiten, bei welcher nur eine ausgewählt werden darf.
/// </summary>
/// <typeparam name="T">
/// Der Datentyp der Auswahlmöglichkeiten / Werte.
/// </typeparam>
public sealed class OneOfMany<T>: CollectionSetting<T, T>, IOneOfMany
{
    /// <summary>
    /// Initialisiert eine neue Instanz von <see cref="OneOfMany{T}"/> mit den angegebenen Daten.
    /// </summary>
    /// <param name="label">
    /// Name der Einstellung.
    /// </param>
    /// <param name="initialItems">
    /// Einstiegswerte der wählbaren Einträge.
    /// </param>
    /// <param name="initialValue">
    /// Einstiegswert der ausgewählten Auswahlmöglichkeit / des Wertes.
    /// </param>
    /// <param name="description">
    /// Beschreibung der Einstellung.
    /// </param>
    /// <param name="itemToStringConverter">
    /// Konvertierungsfunktion von Wert zu Zeichenkette.
    /// </param>
    public OneOfMany(string label = ""
                   , System.Collections.Generic.IEnumerable<T> initialItems = null
                   , T initialValue = default
                   , string description = ""
                   , Func<T, string> itemToStringConverter = null)
        : base(label, initialItems, initialValue, description, itemToStringConverter)
    {
    }

    /// <inheritdoc/>
    public override void ApplyState(IState state)
    {
        // Restores the item list first and then the selected value, directly and without raising
        // events.
        base.ApplyCollectionSettingState(state);
    }

    /// <inheritdoc/>
    public override IState GetState()
    {
        return base.GetCollectionSettingState();
    }

    /// <inheritdoc/>
    protected override bool IsNewValueValid(T value)
    {
        // The default of T (for example null) means "nothing selected" and is always allowed; any
        // other value must be one of the Items.
        if (!Equals(value, default(T)) && !Items.Contains(value))
        {
            return false;
        }

        return base.IsNewValueValid(value);
    }

    /// <inheritdoc/>
    protected override void RemoveInvalidItems()
    {
        // When the selected item has been removed from Items, the selection falls back to the
        // default of T.
        if (!Equals(Value, default(T)) && !Items.Contains(Value))
        {
            Value = default;
        }
    }
}
