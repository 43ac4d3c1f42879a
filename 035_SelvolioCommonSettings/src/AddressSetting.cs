using System;

namespace Selvolio.Common.Settings;

/// <summary>
/// Adresse mit einem vorgegebenen Adressbereich.
/// </summary>
public sealed class AddressSetting: Setting<int>
{
    #region Properties

    /// <summary>
    /// Gibt den Adressvalidierer zurück, welcher über die Gültigkeit einer möglichen Adresse entscheidet.
    /// </summary>
    /// <value>
    /// Der Validierer.
    /// </value>
    public Func<int, bool> AddressValidator { get; }

    #endregion

    #region Construction

    /// <summary>
    /// Initialisiert eine neue Instanz von <see cref="AddressSetting"/> mit den angegebenen Daten.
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
    /// <param name="addressValidator">
    /// Validierer für Adressen. Ist hier kein Validierer angegeben, ist jede Adresse gültig.
    /// </param>
    public AddressSetting(string label = "", int initialValue = default, string description = "",
                          Func<int, bool> addressValidator = null)
        : base(label, initialValue, description)
        => this.AddressValidator = addressValidator ?? (i => true);
    #endregion

    #region Methods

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
    protected override bool IsNewValueValid(int value)
    {
        // Negative addresses are always rejected, before the custom validator is asked.
        if (value < 0)
        {
            return false;
        }

        // With no validator given, the constructor installs one that accepts every value, so every
        // non-negative address is valid.
        return this.AddressValidator(value);
    }
    #endregion
}
