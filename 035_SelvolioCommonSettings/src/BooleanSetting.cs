using Selvolio.Common.Settings.ContainerModel;

namespace Selvolio.Common.Settings;

/// <summary>
/// Entscheidet zwischen Ja und Nein / Wahr und Falsch.
/// </summary>
/// <seealso cref="Setting{Boolean}" />
/// <seealso cref="ToggleableBooleanSetting"/>
public sealed class BooleanSetting : Setting<bool>
{
    #region Construction

    /// <summary>
    /// Initialisiert eine neue Instanz von <see cref="BooleanSetting"/> mit den angegebenen Daten.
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
    /// <seealso cref="SettingContainer.AddBoolean"/>
    public BooleanSetting(string label = "", bool initialValue = default, string description = "")
        : base(label, initialValue, description)
    {
    }
    #endregion

    #region Methods

    /// <inheritdoc/>
    public override void ApplyState(IState state)
    {
        // Restores only the stored value; no events are raised and no validation runs.
        base.ApplySettingState(state);
    }

    /// <inheritdoc/>
    public override IState GetState()
    {
        // The snapshot remembers this instance as its origin, so it can only be applied back to
        // this setting.
        return base.GetSettingState();
    }
    #endregion
}
