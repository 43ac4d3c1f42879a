using System.Linq;
using Selvolio.Common.Settings.IO;

namespace Selvolio.Common.Settings;

/// <summary>
/// Pfad im Dateisystem.
/// </summary>
public sealed class PathSetting: Setting<string>
{
    #region Constructions and Destruction

    /// <summary>
    /// Initialisiert eine neue Instanz von <see cref="PathSetting"/> mit den angegebenen Daten.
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
    /// <seealso cref="SettingContainer.AddPath"/>
    public PathSetting(string label = "", string initialValue = null, string description = "")
        : base(label, initialValue, description)
    {
    }
    #endregion

    #region Public methods

    /// <inheritdoc/>
    public override void ApplyState(IState state)
    {
        this.ApplySettingState(state);
    }

    /// <inheritdoc/>
    public override IState GetState()
    {
        return this.GetSettingState();
    }

    /// <inheritdoc/>
    protected override bool IsNewValueValid(string value)
    {
        // An empty or whitespace-only path counts as "no path" and is always accepted.
        if (string.IsNullOrWhiteSpace(value))
        {
            return true;
        }

        // Only invalid path characters are checked; whether the file or folder exists is not
        // tested.
        foreach (char c in AbstractFileSystem.FileSystem.Path.GetInvalidPathChars())
        {
            if (value.Contains(c))
            {
                return false;
            }
        }

        return true;
    }
    #endregion
}
