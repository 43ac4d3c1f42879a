using System;
using System.Linq;
using Selvolio.Common.Settings.Events;

// ReSharper disable once CheckNamespace
namespace Selvolio.Common.Settings;

/// <summary>
/// Schaltbare Einstellung.
/// </summary>
/// <typeparam name="T">
/// Der generische Datentyp der Einstellung.
/// </typeparam>
public sealed class Toggleable<T>: IToggleable<T>
{
    #region Constants

    /// <summary>
    /// Nachricht, dass das Setzen der Value-Eigenschaft nicht möglich ist.
    /// </summary>
    private const string MESSAGE_SETTING_VALUE_NOT_ALLOWED =
        "Das Setzen der Value-Property ist bei einem Toggleable<T> nicht möglich.";
    #endregion

    #region Events

    /// <summary>
    /// Wird ausgelöst, sobald sich die Aktivität der Einstellung verändert hat.
    /// </summary>
    public event EventHandler<ChangedEventArgs> ActiveChanged;

    /// <summary>
    /// Wird ausgelöst, sobald sich der Wert der geschachtelten Einstellung verändert hat.
    /// </summary>
    public event EventHandler<ChangedEventArgs> InnerValueChanged;

    /// <summary>
    /// Wird ausgelöst, sobald sich der Wert oder die Aktivität der Einstellung verändert hat.
    /// </summary>
    public event EventHandler<ChangedEventArgs> ValueChanged;

    /// <summary>
    /// Wird bei einem <see cref="Toggleable{T}"/> nicht unterstützt.
    /// </summary>
    public event EventHandler<ChangingEventArgs<ISetting<T>>> ValueChanging
    {
        // A Toggleable has no value of its own to change, so subscribing to ValueChanging always
        // throws.
        add => throw new NotSupportedException();
        remove => throw new NotSupportedException();
    }

    /// <summary>
    /// Wird bei einem <see cref="Toggleable{T}"/> nicht unterstützt.
    /// </summary>
    public event EventHandler<ValueRejectedEventArgs> ValueRejected
    {
        // Subscribing to ValueRejected always throws as well; rejections happen on the inner
        // setting and must be observed there.
        add => throw new NotSupportedException();
        remove => throw new NotSupportedException();
    }
    #endregion

    #region Fields
    private ISetting<T> _value;
    private bool _isActive;
    #endregion

    #region Construction

    /// <summary>
    /// Initialisiert eine neue Instanz von <see cref="Toggleable{T}"/> mit den angegebenen Daten.
    /// </summary>
    /// <param name="innerSetting">
    /// <see cref="ISetting{T}"/>-Objekt.
    /// </param>
    /// <param name="label">
    /// Der Name / Beschriftung der Einstellung.
    /// </param>
    /// <param name="initialIsActive">
    /// Einstellung der Aktivität.
    /// </param>
    /// <param name="description">
    /// Beschreibung der Einstellung.
    /// </param>
    public Toggleable(ISetting<T> innerSetting, string label = "", bool initialIsActive = true, string description = "")
    {
        // The inner setting is required and fixed for the lifetime of this object.
        _value = innerSetting ?? throw new ArgumentNullException(nameof(innerSetting));
        // Events fired from the constructor reach no subscribers yet.
        IsActive = initialIsActive;
        Label = label;
        Description = description;

        // The handler is attached for the whole lifetime and never removed, so the inner setting
        // keeps this object referenced.
        _value.ValueChanged += Value_ValueChanged;
    }
    #endregion

    #region Event-Handling
    /// <summary>
    /// Handling für das Event ValueChanged von der inneren Einstellung die geschachtelt ist.
    /// </summary>
    private void Value_ValueChanged(object sender, ChangedEventArgs e)
    {
        // Every inner change is forwarded twice, first as InnerValueChanged and then as
        // ValueChanged, with the same HasChanged flag.
        OnInnerValueChanged(e.HasChanged);
        OnValueChanged(e.HasChanged);
    }
    #endregion

    #region Properties
    /// <summary>
    /// Einstellung des geschachtelten Typs.
    /// </summary>
    public T InnerValue
    {
        get => this.Value.Value;
        // Writes go to the inner setting, so its validation, events and rejection apply, even
        // while inactive.
        set => this.Value.Value = value;
    }
    #region ISetting
    /// <summary>
    /// Gibt die Beschreibung der Einstellung zurück.
    /// </summary>
    public string Description { get; }

    /// <summary>
    /// Gibt den Namen / die Beschriftung der Einstellung zurück.
    /// </summary>
    public string Label { get; }

    /// <summary>
    /// Der Einstellung / Wert.
    /// </summary>
    object ISetting.Value
    {
        get => _value;
        // Replacing the inner setting is never allowed; change InnerValue instead.
        set => throw new NotSupportedException(MESSAGE_SETTING_VALUE_NOT_ALLOWED);
    }

    /// <summary>
    /// Der Einstellung / Wert des enthaltenen Typen.
    /// </summary>
    public ISetting<T> Value
    {
        get => _value;
        // ReSharper disable once ValueParameterNotUsed
        set => throw new NotSupportedException(MESSAGE_SETTING_VALUE_NOT_ALLOWED);
    }
    #endregion
    #region IToggleableBase
    /// <summary>
    /// Gibt die Einstellung der Aktivität zurück.
    /// </summary>
    public bool IsActive
    {
        get => _isActive;
        set
        {
            // ActiveChanged and ValueChanged both fire on every assignment, even when unchanged.
            bool hasChanged = _isActive != value;

            _isActive = value;
            OnActiveChanged(hasChanged);
            OnValueChanged(hasChanged);
        }
    }
    #endregion
    #endregion

    #region Methoden
    /// <summary>
    /// Löst das Ereignis <see cref="ValueChanged"/> aus.
    /// </summary>
    /// <param name="hasChanged">
    /// Ist <see langword="true"/>, wenn der Wert verändert wurde, ansonsten <see langword="false"/>.
    /// </param>
    private void OnValueChanged(bool hasChanged)
    {
        EventHandler<ChangedEventArgs> handler = ValueChanged;
        handler?.Invoke(this, new ChangedEventArgs(hasChanged));
    }

    /// <summary>
    /// Löst das Ereignis <see cref="InnerValueChanged"/> aus.
    /// </summary>
    /// <param name="hasChanged">
    /// Ist <see langword="true"/>, wenn der Wert verändert wurde, ansonsten <see langword="false"/>.
    /// </param>
    private void OnInnerValueChanged(bool hasChanged)
    {
        EventHandler<ChangedEventArgs> handler = InnerValueChanged;
        handler?.Invoke(this, new ChangedEventArgs(hasChanged));
    }

    /// <summary>
    /// Löst das Ereignis <see cref="ActiveChanged"/> aus.
    /// </summary>
    /// <param name="hasChanged">
    /// Ist <see langword="true"/>, wenn der Wert verändert wurde, ansonsten <see langword="false"/>.
    /// </param>
    private void OnActiveChanged(bool hasChanged)
    {
        EventHandler<ChangedEventArgs> handler = ActiveChanged;
        handler?.Invoke(this, new ChangedEventArgs(hasChanged));
    }

    /// <summary>
    /// Überträgt das angegebenen <see cref="IState"/>-Objekt in den Zustand dieses Objektes.
    /// </summary>
    /// <param name="state">
    /// Das einzuspielende <see cref="IState"/>-Objekt.
    /// </param>
    public void ApplyState(IState state)
    {
        this.ValidateStateOrigin(state);

        MementoState memento = (MementoState) state;

        // The inner state is restored before IsActive; if it throws, IsActive stays as it was.
        Value.ApplyState(memento.ChildState);

        // Written to the field directly, so ActiveChanged and ValueChanged are not raised on
        // restore.
        _isActive = memento.IsActive;
    }

    /// <summary>
    /// Ruft ein <see cref="IState"/>-Objekt mit dem aktuellen Zustand der Einstellung ab.
    /// </summary>
    /// <returns>
    /// Das abgefragte <see cref="IState"/>-Objekt.
    /// </returns>
    public IState GetState()
    {
        // The snapshot nests the inner setting's own snapshot, whose origin is the inner setting.
        return new MementoState(Value.GetState(), IsActive, this);
    }

    /// <summary>
    /// Gibt die String-Darstellung des aktuellen <see cref="ISetting{T}"/>-Objektes zurück.
    /// </summary>
    /// <returns>
    /// Zeichenkette mit dem <see cref="ISetting{T}"/>-Objektes und den aktuellen Einstellungen.
    /// </returns>
    public override string ToString()
    {
        Type type = typeof(T);
        string typeName = type.Name;
        if (type.IsGenericType)
        {
            typeName += "<" + string.Join(",", type.GenericTypeArguments.Select(x => x.Name).OfType<object>()) + ">";
        }
        return $"{GetType().Name}<{typeName}>[Label=\"{Label}\";InnerValue=\"{InnerValue}\"]";
    }
    #endregion

    #region Datenhaltungsklassen

    /// <summary>
    /// Hält den wiederherstellbaren Zustand des Objekts in unveränderlicher Form fest.
    /// </summary>
    private class MementoState: IState
    {
        #region Construction
        /// <summary>
        /// Initialisiert eine neue Instanz von <see cref="MementoState"/> mit den angegebenen Daten.
        /// </summary>
        /// <param name="childState">
        /// Status der geschachtelten Einstellung.
        /// </param>
        /// <param name="isActive">
        /// Gibt an, ob die Einstellung aktiv ist (true) oder nicht (false).
        /// </param>
        /// <param name="origin">
        /// Ursprungsklasse, für welche die Einstellung vorgenommen wurde.
        /// </param>
        public MementoState(IState childState, bool isActive, object origin)
        {
            ChildState = childState;
            IsActive = isActive;
            Origin = origin;
        }
        #endregion

        #region Properties
        /// <summary>
        /// Die geschachtelte Einstellung als Status.
        /// </summary>
        public IState ChildState { get; }

        /// <summary>
        /// Einstellung der Aktivität.
        /// </summary>
        public bool IsActive { get; }

        /// <summary>
        /// Gibt die ursprüngliche Quelle des Queuing-Status zurück.
        /// </summary>
        /// <remarks>
        /// Diese Eigenschaft wird genutzt, um zu verhindern, dass ein Queuing-Status von einem falschen
        /// Objekt eingespielt wird.
        /// </remarks>
        public object Origin { get; }
        #endregion
    }
    #endregion
}
