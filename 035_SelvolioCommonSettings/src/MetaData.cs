using System;

namespace Selvolio.Common.Settings;

/// <summary>
/// Enthält Metadaten des Makros wie zum Beispiel die Schreibrechte, sichtbar usw.
/// </summary>
public sealed class MetaData: IMetaData
{
    #region Events
    /// <summary>
    /// Wird ausgelöst, wenn der Wert der Eigenschaft <see cref="IMetaData.IsHidden"/> geändert wurde.
    /// </summary>
    public event EventHandler HiddenChanged;

    /// <summary>
    /// Wird ausgelöst, wenn der Wert der Eigenschaft <see cref="IsReadOnly"/> geändert wurde.
    /// </summary>
    public event EventHandler ReadOnlyChanged;
    #endregion

    #region Fields
    private bool _isHidden;
    private bool _isReadOnly;
    #endregion

    #region Construction

    /// <summary>
    /// Initialisiert eine neue Instanz von <see cref="MetaData"/> mit den angegebenen Daten.
    /// </summary>
    /// <param name="readOnly">
    /// Schreibrechte des Benutzers für dieses Makro.
    /// </param>
    /// <param name="hidden">
    /// Gibt an, ob das Makro ausgeblendet wird oder nicht.
    /// </param>
    /// <param name="scope">
    /// Gibt an, ob der Benutzer die Einstellung gemäß seiner Berechtigungen nur für sich oder global
    /// einstellen darf.
    /// </param>
    public MetaData(bool readOnly = false, bool hidden = false, SettingScope scope = SettingScope.None)
    {
        // Both flags are written through their setters, but no handler can be attached yet, so the
        // events go unheard.
        IsReadOnly = readOnly;
        IsHidden = hidden;
        Scope = scope;
    }
    #endregion

    /// <summary>
    /// Gibt an, ob das Makro ausgeblendet wird.
    /// </summary>
    public bool IsHidden
    {
        get => _isHidden;
        set
        {
            // HiddenChanged fires on every assignment, even when the value is unchanged.
            _isHidden = value;
            OnHiddenChanged();
        }
    }

    /// <summary>
    /// Gibt an, ob der Benutzer das Makro ändern kann.
    /// </summary>
    public bool IsReadOnly
    {
        get => _isReadOnly;
        set
        {
            // ReadOnlyChanged fires on every assignment, even when the value is unchanged.
            _isReadOnly = value;
            OnReadOnlyChanged();
        }
    }

    /// <inheritdoc/>
    public SettingScope Scope { get; }

    /// <inheritdoc/>
    public void ApplyState(IState state)
    {
        this.ValidateStateOrigin(state);
        MementoState memento = (MementoState) state;
        // Written to the fields directly, so HiddenChanged and ReadOnlyChanged are not raised on
        // restore.
        _isReadOnly = memento.IsReadOnly;
        _isHidden = memento.IsHidden;
    }

    /// <inheritdoc/>
    public IState GetState()
    {
        return new MementoState(IsReadOnly, IsHidden, this);
    }

    /// <summary>
    /// Erzeugt das Ereignis <see cref="HiddenChanged"/>.
    /// </summary>
    private void OnHiddenChanged()
    {
        EventHandler handler = HiddenChanged;
        handler?.Invoke(this, EventArgs.Empty);
    }

    /// <summary>
    /// Erzeugt das Ereignis <see cref="ReadOnlyChanged"/>.
    /// </summary>
    private void OnReadOnlyChanged()
    {
        EventHandler handler = ReadOnlyChanged;
        handler?.Invoke(this, EventArgs.Empty);
    }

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
        /// <param name="isReadOnly">
        /// Schreibschutz für das Objekt.
        /// </param>
        /// <param name="isHidden">
        /// Gibt an, ob ein Objekt ausgeblendet ist (true) oder nicht (false).
        /// </param>
        /// <param name="origin">
        /// Herkunftsobjekt des Status.
        /// </param>
        public MementoState(bool isReadOnly, bool isHidden, object origin)
        {
            IsReadOnly = isReadOnly;
            IsHidden = isHidden;
            Origin = origin;
        }
        #endregion

        /// <summary>
        /// Gibt an, ob das Makro ausgeblendet wird oder nicht.
        /// </summary>
        public bool IsHidden { get; }

        /// <summary>
        /// Gibt an, ob Schreibzugriffe auf das Makro gestattet werden oder nicht.
        /// </summary>
        public bool IsReadOnly { get; }

        /// <summary>
        /// Gibt die ursprüngliche Quelle des Queuing-Status zurück.
        /// </summary>
        /// <remarks>
        /// Diese Eigenschaft wird genutzt, um zu verhindern, dass ein Queuing-Status von einem falschen
        /// Objekt eingespielt wird.
        /// </remarks>
        public object Origin { get; }
    }
    #endregion
}
