namespace Selvolio.Common.Settings;

/// <summary>
/// Zeichenkette.
/// </summary>
public sealed class StringSetting: Setting<string>
{
    #region Construction

    /// <summary>
    /// Initialisiert eine neue Instanz von <see cref="StringSetting"/> mit den angegebenen Daten.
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
    /// <seealso cref="SettingContainer.AddString"/>
    public StringSetting(string label = "", string initialValue = default, string description = "")
        : base(label, initialValue, description)
    {
    }
    #endregion

    #region Methods

    /// <inheritdoc/>
    public override void ApplyState(IState state)
    {
        // Restores only the stored string, without events.
        this.ApplySettingState(state);
    }

    /// <inheritdoc/>
    public override IState GetState()
    {
        // The snapshot references this instance as its origin.
        return this.GetSettingState();
    }
    #endregion
}
