namespace Selvolio.Common.Settings;

/// <summary>
/// Einstellung für Ganzzahlen (4 Bytes).
/// </summary>
public sealed class IntSetting: ValueSetting<int>
{
    #region Construction

    /// <summary>
    /// Initialisiert eine neue Instanz von <see cref="IntSetting"/> mit den angegebenen Daten.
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
    /// <seealso cref="SettingContainer.AddInt"/>
    public IntSetting(string label = "", int? initialValue = 0, string description = "", bool mustHaveValue = true)
        : base(label, initialValue, description, mustHaveValue)
    {
    }
    #endregion

    #region Methods

    /// <inheritdoc/>
    public override void ApplyState(IState state)
    {
        // Restores value, range and MustHaveValue without validation or events.
        base.ApplyValueSettingState(state);
    }

    /// <inheritdoc/>
    public override IState GetState()
    {
        // The snapshot holds the value together with MinValue, MaxValue and MustHaveValue.
        return base.GetValueSettingState();
    }
    #endregion
}
