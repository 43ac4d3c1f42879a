using System;

namespace Selvolio.Common.Settings;

/// <summary>
/// Basiseinstellung eines numerischen Datentyps.
/// </summary>
/// <typeparam name="T">
/// Datentyp der Einstellung.
/// </typeparam>
public abstract class ValueSetting<T>: Setting<T?> where T: struct, IComparable<T>
{
    #region Fields

    private T? _maxValue;
    private T? _minValue;

    private bool _mustHaveValue;

    #endregion

    #region Properties

    /// <summary>
    /// Gibt den maximal zulässigen Wert für diese Einstellung zurück.
    /// </summary>
    /// <value>
    /// <see langword="null"/> wenn es keine Maximalwert-Regelung gibt.
    /// </value>
    public virtual T? MaxValue
    {
        get => this._maxValue;
        set
        {
            // A maximum below the current minimum throws; null removes the upper bound.
            if (value.HasValue && this.MinValue.HasValue && value.Value.CompareTo(this.MinValue.Value) < 0)
            {
                throw new ArgumentOutOfRangeException(nameof(value));
            }

            this._maxValue = value;

            // Setting a new bound clamps the current value; e.g. value 10 with a new maximum of 5
            // becomes 5. Null stays null.
            this.Value = this.AdjustToRange(this.Value);
        }
    }

    /// <summary>
    /// Gibt den minimal zulässigen Wert für diese Einstellung zurück.
    /// </summary>
    /// <value>
    /// <see langword="null"/> wenn es keine Minimalwert-Regelung gibt.
    /// </value>
    public virtual T? MinValue
    {
        get => this._minValue;
        set
        {
            // A minimum above the current maximum throws.
            if (value.HasValue && this.MaxValue.HasValue && value.Value.CompareTo(this.MaxValue.Value) > 0)
            {
                throw new ArgumentOutOfRangeException(nameof(value));
            }

            this._minValue = value;

            // Goes through the setter, which raises ValueChanged even when clamping changed
            // nothing.
            this.Value = this.AdjustToRange(this.Value);
        }
    }

    /// <summary>
    /// Gibt zurück, ob der Wert gesetzt sein muss (true) oder nicht (false).
    /// </summary>
    public bool MustHaveValue
    {
        get => this._mustHaveValue;
        set
        {
            this._mustHaveValue = value;
            // Switching the flag on fills a missing value with default(T) clamped into range; e.g.
            // with a minimum of 3 the value becomes 3. Switching it off leaves the value alone.
            if (this._mustHaveValue)
            {
                if (!this.Value.HasValue)
                {
                    this.Value = this.AdjustToRange(default(T));
                }
            }
        }
    }
    #endregion

    #region Construction

    /// <summary>
    /// Initialisiert eine neue Instanz von <see cref="ValueSetting{T}"/> mit den angegebenen Daten.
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
    /// <b>True</b>, wenn die Einstellung einen Wert haben muss, ansonsten <b>false</b>.
    /// </param>
    public ValueSetting(string label = "", T? initialValue = default, string description = "",
                        bool mustHaveValue = false)
        : base(label, initialValue, description)
    {
        // Runs after the base constructor has stored initialValue unchecked, so a null start value
        // with mustHaveValue true becomes a clamped default. The range is still empty at this
        // point.
        MustHaveValue = mustHaveValue;
    }
    #endregion

    #region Methods

    /// <summary>
    /// Überträgt das angegebenen <see cref="IState"/>-Objekt in den Zustand dieses Objektes.
    /// </summary>
    /// <param name="state">
    /// Das einzuspielende <see cref="IState"/>-Objekt.
    /// </param>
    protected void ApplyValueSettingState(IState state)
    {
        this.ValidateStateOrigin(state);

        MementoState memento = (MementoState) state;

        // The value is restored first and the bounds afterwards, all without validation or events,
        // so the restored value is not clamped against the restored range.
        this.ApplySettingState(memento.SettingState);
        this._minValue = memento.MinValue;
        this._maxValue = memento.MaxValue;
        this._mustHaveValue = memento.MustHaveValue;
    }

    /// <summary>
    /// Ruft ein <see cref="IState"/>-Objekt mit dem aktuellen Zustand der Einstellung ab.
    /// </summary>
    /// <returns>
    /// Das abgefragte <see cref="IState"/>-Objekt.
    /// </returns>
    protected IState GetValueSettingState()
    {
        return new MementoState(this.GetSettingState(), this.MinValue, this.MaxValue, this.MustHaveValue, this);
    }

    /// <inheritdoc/>
    protected override bool IsNewValueValid(T? proposedValue)
    {
        // Null is rejected when a value is required, and otherwise always accepted.
        if (this.MustHaveValue && !proposedValue.HasValue)
        {
            return false;
        }

        // Values outside the bounds are rejected here and not clamped, because the setter
        // validates before it refines.
        if (this._minValue.HasValue && proposedValue.HasValue && proposedValue.Value.CompareTo(this._minValue.Value) < 0)
        {
            return false;
        }

        if (this._maxValue.HasValue && proposedValue.HasValue && proposedValue.Value.CompareTo(this._maxValue.Value) > 0)
        {
            return false;
        }

        return base.IsNewValueValid(proposedValue);
    }

    /// <inheritdoc/>
    protected override T? RefineValue(T? value)
    {
        // Here clamping only matters for callers that call RefineValue directly, such as
        // DecimalSetting.DecimalPlaces.
        return this.AdjustToRange(value);
    }

    /// <summary>
    /// Bereinigt einen eingestellten Wert dahingehend, dass der Wert im erlaubten Wertebereich liegt.
    /// Andernfalls wird er ggf. auf das gültige Minimum bzw. Maximum geändert.
    /// </summary>
    /// <param name="value">
    /// Auszugleichender Wert.
    /// </param>
    /// <returns>
    /// Der bereinigte Wert.
    /// </returns>
    private T? AdjustToRange(T? value)
    {
        // Null passes through unchanged and is never replaced by a bound.
        if (!value.HasValue)
        {
            return null;
        }

        T refinedValue = value.Value;

        // Because the setters keep minimum ≤ maximum, at most one bound can apply: min 0, max 10
        // turns -4 into 0 and 12 into 10.
        if (this._minValue.HasValue && refinedValue.CompareTo(this._minValue.Value) < 0)
        {
            refinedValue = this._minValue.Value;
        }
        else if (this._maxValue.HasValue && refinedValue.CompareTo(this._maxValue.Value) > 0)
        {
            refinedValue = this._maxValue.Value;
        }

        return refinedValue;
    }
    #endregion

    #region Member classes

    /// <summary>
    /// Hält den aktuellen Status der Einstellung fest.
    /// </summary>
    private class MementoState: IState
    {
        #region Properties

        /// <summary>
        /// Gibt den maximal möglichen Wert zurück.
        /// </summary>
        /// <value>
        /// Der Wert.
        /// </value>
        public T? MaxValue { get; }

        /// <summary>
        /// Gibt den minimal möglichen Wert zurück.
        /// </summary>
        /// <value>
        /// Der Wert.
        /// </value>
        public T? MinValue { get; }

        /// <summary>
        /// Gibt den zurück, ob ein Wert gesetzt sein muss (true) oder nicht (false).
        /// </summary>
        public bool MustHaveValue { get; }

        /// <summary>
        /// Gibt die ursprüngliche Quelle des Queuing-Status zurück.
        /// </summary>
        /// <remarks>
        /// Diese Eigenschaft wird genutzt, um zu verhindern, dass ein Queuing-Status von einem falschen
        /// Objekt eingespielt wird.
        /// </remarks>
        public object Origin { get; }

        /// <summary>
        /// Gibt die Memento-Statusdaten der Basisklasse zurück.
        /// </summary>
        /// <value>
        /// Der Status.
        /// </value>
        public IState SettingState { get; }

        #endregion

        #region Construction

        /// <summary>
        /// Initialisiert eine neue Instanz von <see cref="MementoState"/> mit den angegebenen Daten.
        /// </summary>
        /// <param name="settingState">
        /// Status der Ursprungsklasse.
        /// </param>
        /// <param name="minValue">
        /// Mögliches Minimum.
        /// </param>
        /// <param name="maxValue">
        /// Mögliches Maximum.
        /// </param>
        /// <param name="mustHaveValue">
        /// <see langword="true"/>, wenn ein Wert gesetzt sein muss, ansonsten <see langword="false"/>.
        /// </param>
        /// <param name="origin">
        /// Quelle.
        /// </param>
        public MementoState(IState settingState, T? minValue, T? maxValue, bool mustHaveValue, object origin)
        {
            SettingState = settingState;
            MinValue = minValue;
            MaxValue = maxValue;
            MustHaveValue = mustHaveValue;
            Origin = origin;
        }
        #endregion
    }

    #endregion
}
