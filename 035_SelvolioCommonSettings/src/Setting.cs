using System;
using System.Linq;
using Selvolio.Common.Settings.Events;
using Selvolio.Common.Settings.Exceptions;

// ReSharper disable once CheckNamespace
namespace Selvolio.Common.Settings;

/// <summary>
/// Basiseinstellung eines beliebigen Datentyps.
/// </summary>
/// <typeparam name="T">
/// Datentyp der Einstellung.
/// </typeparam>
public abstract class Setting<T>: ISetting<T>
{
    #region Constants

    /// <summary>
    /// Nachricht, wenn das aktuelle Setzen des Wertes abgebrochen wurde.
    /// </summary>
    private const string MESSAGE_CANCELLED = "Das Setzen des Wertes wurde abgebrochen.";

    /// <summary>
    /// Nachricht, wenn der gegebene Wert nicht gesetzt werden kann.
    /// </summary>
    private const string MESSAGE_CANNOT_CAST = "Der gegebene Wert kann nicht als Wert der Einstellung gesetzt werden.";

    /// <summary>
    /// Nachricht: Der Wert ist ungültig.
    /// </summary>
    private const string MESSAGE_ISVALID_FAILED = "Der gesetzte Wert ist ungültig.";

    /// <summary>
    /// Nachricht: Es wurde eine unbekannte andere Ausnahme erstellt.
    /// </summary>
    private const string MESSAGE_OTHER_EXCEPTION = "Der gesetzte Wert hat eine Ausnahme verursacht.";
    #endregion

    #region Events

    #region ISetting

    /// <summary>
    /// Wird ausgelöst, sobald sich der Wert der Einstellung verändert hat.
    /// </summary>
    public event EventHandler<ChangedEventArgs> ValueChanged;

    /// <inheritdoc/>
    public event EventHandler<ChangingEventArgs<T>> ValueChanging;

    /// <summary>
    /// Wird ausgelöst, sobald versucht wurde, einen ungültigen Wert zuzuweisen.
    /// </summary>
    public event EventHandler<ValueRejectedEventArgs> ValueRejected;

    #endregion

    #endregion

    #region Fields

    private T _value;

    #endregion

    #region Properties

    #region ISetting

    /// <inheritdoc/>
    public string Description { get; protected set; }

    /// <inheritdoc/>
    public string Label { get; protected set; }

    /// <inheritdoc/>
    public T Value
    {
        get => this._value;
        set
        {
            // The proposed value is validated before the ValueChanging handlers see it.
            if (!IsNewValueValid(value))
            {
                OnValueRejected(MESSAGE_ISVALID_FAILED);
                return;
            }

            // ValueChanging handlers can cancel the assignment or replace NewValue.
            var valueChangingEventArgs = OnValueChanging(value);
            if (valueChangingEventArgs.Cancel)
            {
                OnValueRejected(MESSAGE_CANCELLED);
                return;
            }

            // Checked a second time because a handler may have replaced NewValue with something
            // invalid.
            if (!IsNewValueValid(valueChangingEventArgs.NewValue))
            {
                OnValueRejected(MESSAGE_ISVALID_FAILED);
                return;
            }

            // hasChanged compares the value before refining, so a value that clamping or rounding
            // turns back into the current one still reports a change.
            bool hasChanged = !Equals(this._value, valueChangingEventArgs.NewValue);
            // Refining happens after validation: an out-of-range value is rejected, not clamped,
            // so RefineValue only changes values that already pass.
            this._value = this.RefineValue(valueChangingEventArgs.NewValue);
            // ValueChanged fires on every accepted assignment, even when nothing changed.
            this.OnValueChanged(hasChanged);
        }
    }

    /// <inheritdoc/>
    object ISetting.Value
    {
        get => ((ISetting<T>) this).Value;
        set
        {
            // Rejects values of the wrong type; a null value passes as the default.
            if (value is not T && !Equals(value, default(T)))
            {
                // Rejection is reported with Handled-capable args; the exception is thrown only if
                // no handler marks it handled.
                var message = new ValueRejectedEventArgs(MESSAGE_CANNOT_CAST, true);
                this.OnValueRejected(message);
                if (!message.Handled)
                {
                    throw new InvalidValueException(MESSAGE_CANNOT_CAST);
                }
                return;
            }

            try
            {
                // Null and other default values are assigned as default(T) instead of being cast.
                if (Equals(value, default(T)))
                {
                    ((ISetting<T>) this).Value = default;
                }
                else
                {
                    ((ISetting<T>) this).Value = (T)value;
                }
            }
            catch (Exception ex) when (ex is not InvalidValueException)
            {
                // Any exception other than InvalidValueException from validation, handlers or
                // refining is wrapped; the InvalidValueException thrown above passes through
                // unwrapped.
                throw new InvalidValueException(MESSAGE_OTHER_EXCEPTION, ex);
            }
        }
    }

    #endregion
    #endregion

    #region Construction

    /// <summary>
    /// Initialisiert eine neue Instanz von <see cref="Setting{T}"/> mit den angegebenen Daten.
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
    protected Setting(string label = "", T initialValue = default, string description = "")
    {
        Label = label;
        Description = description;
        // Written to the field directly: the initial value is never validated or refined and
        // raises no event.
        _value = initialValue;
    }
    #endregion

    #region Methods

    /// <inheritdoc/>
    public abstract void ApplyState(IState state);

    /// <summary>
    /// Überträgt das angegebenen <see cref="IState"/>-Objekt in den Zustand dieses Objektes.
    /// </summary>
    /// <param name="state">
    /// Das einzuspielende <see cref="IState"/>-Objekt.
    /// </param>
    protected void ApplySettingState(IState state)
    {
        this.ValidateStateOrigin(state);

        MementoState memento = (MementoState) state;
        // Written to the field directly, so no validation, refining or ValueChanged takes place.
        this._value = memento.Value;
    }

    /// <inheritdoc/>
    public abstract IState GetState();

    /// <summary>
    /// Ruft ein <see cref="IState"/>-Objekt mit dem aktuellen Zustand der Einstellung ab.
    /// </summary>
    /// <returns>
    /// Das abgefragte <see cref="IState"/>-Objekt.
    /// </returns>
    protected IState GetSettingState()
    {
        // The value is captured as-is; for reference types only the reference is stored, so a
        // mutable value changed later also changes the snapshot.
        return new MementoState(this.Value, this);
    }

    /// <summary>
    /// Prüft, ob der angegebene Wert gesetzt werden darf.
    /// </summary>
    /// <param name="value">
    /// Der zu prüfende Wert.
    /// </param>
    /// <returns>
    /// Ist <see langword="true"/>, wenn der Wert gesetzt werden darf,
    /// ansonsten <see langword="false"/>.
    /// </returns>
    protected virtual bool IsNewValueValid(T value)
    {
        return true;
    }

    /// <summary>
    /// Löst das Ereignis <see cref="ValueChanged"/> aus.
    /// </summary>
    /// <param name="hasChanged">
    /// Gibt an, ob der Inhalt verändert wurde (<see langword="true"/>) oder nicht (<see langword="false"/>).
    /// </param>
    protected void OnValueChanged(bool hasChanged)
    {
        EventHandler<ChangedEventArgs> handler = this.ValueChanged;
        handler?.Invoke(this, new ChangedEventArgs(hasChanged));
    }
    /// <summary>
    /// Löst das Ereignis <see cref="ValueChanging"/> aus.
    /// </summary>
    /// <param name="newValue">
    /// Der neue Wert.
    /// </param>
    /// <returns>
    /// Die Event-Argumente, welche an das Event übergeben wurden.
    /// </returns>
    protected ChangingEventArgs<T> OnValueChanging(T newValue)
    {
        ChangingEventArgs<T> args = new(newValue);
        this.ValueChanging?.Invoke(this, args);
        return args;
    }
    /// <summary>
    /// Löst das Ereignis <see cref="ValueRejected"/> aus.
    /// </summary>
    /// <param name="message">
    /// Nachricht.
    /// </param>
    protected void OnValueRejected(string message)
    {
        this.OnValueRejected(new ValueRejectedEventArgs(message, false));
    }

    /// <summary>
    /// Löst das Ereignis <see cref="ValueRejected"/> aus.
    /// </summary>
    /// <param name="args">
    /// Event-Argumente.
    /// </param>
    protected void OnValueRejected(ValueRejectedEventArgs args)
    {
        this.ValueRejected?.Invoke(this, args);
    }

    /// <summary>
    /// Bereinigt den internen Wert.
    /// </summary>
    /// <param name="value">
    /// Der zu bereinigende Wert.
    /// </param>
    /// <returns>
    /// Der bereinigte Wert.
    /// </returns>
    protected virtual T RefineValue(T value)
    {
        return value;
    }

    /// <inheritdoc/>
    public override string ToString()
    {
        // Formats generic type arguments one level deep, e.g. "List`1<Int32>".
        Type type = typeof(T);
        string typeName = type.Name;
        if (type.IsGenericType)
        {
            typeName += "<" + string.Join(",", type.GenericTypeArguments.Select(x => x.Name).OfType<object>()) + ">";
        }
        return $"{GetType().Name}<{typeName}>[Label=\"{this.Label}\";Value=\"{this.Value}\"]";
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
        /// Gibt die ursprüngliche Quelle des Queuing-Status zurück.
        /// </summary>
        /// <remarks>
        /// Diese Eigenschaft wird genutzt, um zu verhindern, dass ein Queuing-Status von einem falschen
        /// Objekt eingespielt wird.
        /// </remarks>
        public object Origin { get; }

        /// <summary>
        /// Gibt den aktuellen Wert der Einstellung zurück.
        /// </summary>
        /// <value>
        /// Der Wert.
        /// </value>
        public T Value { get; }

        #endregion

        #region Construction

        /// <summary>
        /// Initialisiert eine neue Instanz von <see cref="MementoState"/> mit den angegebenen Daten.
        /// </summary>
        /// <param name="value">
        /// Der Wert der Einstellung.
        /// </param>
        public MementoState(T value, object origin)
        {
            this.Value = value;
            this.Origin = origin;
        }
        #endregion
    }
    #endregion
}
