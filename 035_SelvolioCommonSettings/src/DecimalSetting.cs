using System;
using Selvolio.Common.Settings.Events;

// ReSharper disable once CheckNamespace
namespace Selvolio.Common.Settings;

/// <summary>
/// Einstellung für eine Dezimalzahl ((16 bytes).
/// </summary>
public sealed class DecimalSetting: ValueSetting<decimal>
{
    #region Events

    /// <summary>
    /// Wird ausgelöst, nachdem die Eigenschaft <see cref="DecimalPlaces"/> geändert wurde.
    /// </summary>
    public event EventHandler<ChangedEventArgs> DecimalPlacesChanged;

    #endregion

    #region Properties

    /// <summary>
    /// Gibt die maximale Anzahl von Nachkommastellen zurück.
    /// </summary>
    /// <value>
    /// Die maximale Anzahl von Nachkommastellen.
    /// Dieser Eintrag ist optional und bei Bedarf über <see langword="null"/> abschaltbar.
    /// Ist hier ein Standard-Wert hinterlegt, so können nur soviele Nachkommastellen hier vorhanden sein, wie hier
    /// angegeben wird.
    /// </value>
    public int? DecimalPlaces
    {
        get => _decimalPlaces;
        set
        {
            // A negative number of decimal places throws; null turns rounding off.
            if (value is < 0)
            {
                throw new ArgumentOutOfRangeException(nameof(value));
            }

            // DecimalPlacesChanged fires even when the value is the same, with hasChanged false.
            bool hasChanged = value != _decimalPlaces;
            this._decimalPlaces = value;
            this.OnDecimalPlacesChanged(hasChanged);

            // The current value is rounded again under the new precision; e.g. 1.235 with 2 places
            // becomes 1.24.
            decimal? refinedValue = this.RefineValue(this.Value);
            // Only assigns when rounding changed something, so ValueChanged is not raised for
            // nothing.
            if (refinedValue != this.Value)
            {
                this.Value = refinedValue;
            }
        }
    }

    private int? _decimalPlaces;

    #endregion

    #region Construction

    /// <summary>
    /// Initialisiert eine neue Instanz von <see cref="DecimalSetting"/> mit den angegebenen Daten.
    /// </summary>
    /// <param name="label">
    /// Name der Einstellung.
    /// </param>
    /// <param name="initialValue">
    /// Einstiegswert der Einstellung.
    /// </param>
    /// <param name="description">
    /// Beschreibung der Einstellung.
    /// </param>
    /// <param name="mustHaveValue">
    /// Gibt an, ob die Einstellung einen Wert haben muss (true) oder nicht (false).
    /// </param>
    /// <seealso cref="SettingContainer.AddDecimal"/>
    public DecimalSetting(string label = "", decimal? initialValue = 0m, string description = "",
                          bool mustHaveValue = true)
        : base(label, initialValue, description, mustHaveValue)
    {
    }
    #endregion

    #region Methods

    /// <inheritdoc cref="Setting{T}.ApplyState"/>
    public override void ApplyState(IState state)
    {
        this.ValidateStateOrigin(state);

        MementoState memento = (MementoState) state;
        // Written to the field directly so no event fires and the current value is not rounded
        // again; the nested state then restores the stored value as it was.
        this._decimalPlaces = memento.DecimalPlaces;
        this.ApplyValueSettingState(memento.ValueSettingState);
    }

    /// <inheritdoc cref="Setting{T}.GetState"/>
    public override IState GetState()
    {
        // This snapshot has no own origin; it reports the origin of the nested ValueSetting
        // snapshot.
        return new MementoState(this.DecimalPlaces, this.GetValueSettingState());
    }

    /// <inheritdoc/>
    protected override decimal? RefineValue(decimal? value)
    {
        // The range is clamped first and the result is rounded afterwards.
        decimal? result = base.RefineValue(value);

        if (result.HasValue && this.DecimalPlaces.HasValue)
        {
            // AwayFromZero rounds midpoints outward: 2.5 becomes 3 and -2.5 becomes -3 at 0
            // places, unlike the banker's rounding that Math.Round uses by default.
            return Math.Round(result.Value, this.DecimalPlaces.Value, MidpointRounding.AwayFromZero);
        }

        return result;
    }

    /// <summary>
    /// Führt das Ereignis <see cref="DecimalPlacesChanged"/> aus.
    /// </summary>
    /// <param name="hasChanged">
    /// Gibt an, ob der Inhalt verändert wurde (<see langword="true"/>) oder nicht (<see langword="false"/>).
    /// </param>
    private void OnDecimalPlacesChanged(bool hasChanged)
    {
        EventHandler<ChangedEventArgs> handler = this.DecimalPlacesChanged;
        handler?.Invoke(this, new ChangedEventArgs(hasChanged));
    }
    #endregion

    #region Nested type: MementoState

    /// <summary>
    /// Hält den Status der Einstellung fest.
    /// </summary>
    private class MementoState: IState
    {
        #region Properties

        /// <summary>
        /// Gibt die maximale Anzahl von Nachkommastellen zurück.
        /// </summary>
        /// <value>
        /// Die maximale Anzahl von Nachkommastellen.
        /// </value>
        public int? DecimalPlaces { get; }

        /// <summary>
        /// Gibt die ursprüngliche Quelle des Queuing-Status zurück.
        /// </summary>
        /// <remarks>
        /// Diese Eigenschaft wird genutzt, um zu verhindern, dass ein Queuing-Status von einem falschen
        /// Objekt eingespielt wird.
        /// </remarks>
        public object Origin => this.ValueSettingState.Origin;

        /// <summary>
        /// Gibt den Status der Ursprungsklasse zurück.
        /// </summary>
        /// <value>
        /// Der Status.
        /// </value>
        public IState ValueSettingState { get; }

        #endregion

        #region Construction

        /// <summary>
        /// Initialisiert eine neue Instanz von <see cref="MementoState"/> mit den angegebenen Daten.
        /// </summary>
        /// <param name="decimalPlaces">
        /// Maximale Anzahl von Nachkommastellen.
        /// </param>
        /// <param name="valueSettingState">
        /// Status der Ursprungsklasse.
        /// </param>
        public MementoState(int? decimalPlaces, IState valueSettingState)
        {
            this.DecimalPlaces = decimalPlaces;
            this.ValueSettingState = valueSettingState;
        }
        #endregion
    }

    #endregion
}
