using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Selvolio.Common.Settings.Events;

// ReSharper disable once CheckNamespace
namespace Selvolio.Common.Settings;

/// <summary>
/// Einstellung mit vordefinierten Auswahlmöglichkeiten.
/// </summary>
/// <typeparam name="TItems">
/// Der Datentyp der Auswahlmöglichkeiten / Werte.
/// </typeparam>
/// <typeparam name="TValue">
/// Datentyp der Einstellung.
/// </typeparam>
public abstract class CollectionSetting<TItems, TValue>: Setting<TValue>, IHasItems<TItems>
{
    #region Events

    /// <inheritdoc/>
    public event EventHandler<ChangedEventArgs> ItemsChanged;

    #endregion

    #region Properties

    /// <inheritdoc cref="IHasItems.Items"/>
    public IEnumerable<TItems> Items => _items.Select(x => x);

    /// <inheritdoc/>
    IEnumerable IHasItems.Items => this.Items;

    /// <inheritdoc/>
    public Func<TItems, string> ItemToStringConverter { get; }

    /// <inheritdoc/>
    Func<object, string> IHasItems.ItemToStringConverter => _iHasItemsItemToStringConverter;

    /// <summary>
    /// Untyped counterpart of ItemToStringConverter for IHasItems callers; objects that are not
    /// TItems fall back to their own ToString.
    /// </summary>
    private readonly Func<object, string> _iHasItemsItemToStringConverter;

    #endregion

    #region

    /// <summary>
    /// Not readonly because ApplyCollectionSettingState replaces the whole list.
    /// </summary>
    private List<TItems> _items = new();

    #endregion

    #region Construction

    /// <summary>
    /// Initialisiert eine neue Instanz von <see cref="CollectionSetting{TItems,TValue}"/>
    /// mit den angegebenen Daten.
    /// </summary>
    /// <param name="label">
    /// Name / Label der Einstellung.
    /// </param>
    /// <param name="initialItems">
    /// Initial angebotene Items.
    /// </param>
    /// <param name="initialValue">
    /// Initiale Einstellung.
    /// </param>
    /// <param name="description">
    /// Beschreibung der Einstellung.
    /// </param>
    /// <param name="itemToStringConverter">
    /// Konvertierungsfunktion von Wert zu Zeichenkette.
    /// </param>
    protected CollectionSetting(string label = ""
                              , IEnumerable<TItems> initialItems = null
                              , TValue initialValue = default
                              , string description = ""
                              , Func<TItems, string> itemToStringConverter = null)
        : base(label, default, description)
    {
        // Items must be filled before Value is assigned, because the Value setter validates
        // against Items in subclasses; with the order swapped, a valid initial value would be
        // rejected.
        _items.AddRange(initialItems ?? Enumerable.Empty<TItems>());
        // Goes through the validating setter; an initial value that is not among the items is
        // rejected and the base default stays.
        this.Value = initialValue;
        // The default converter turns a null item into an empty string, so it never returns null.
        this.ItemToStringConverter = itemToStringConverter ?? (item => item?.ToString() ?? string.Empty);
        {
            this._iHasItemsItemToStringConverter = obj =>
                                                   {
                                                       if (this.ItemToStringConverter != null && obj is TItems typedObj)
                                                       {
                                                           return this.ItemToStringConverter(typedObj);
                                                       }

                                                       // Returns null for a null object, unlike the typed
                                                       // default converter.
                                                       return obj?.ToString();
                                                   };
        }
    }

    #endregion

    #region Methods

    /// <summary>
    /// Prüft, ob das angegebenen Item hinzugefügt werden darf.
    /// </summary>
    /// <param name="item">
    /// Das zu prüfende Item.
    /// </param>
    /// <returns>
    /// <b>True</b>, wenn das Item hinzugefügt werden darf,
    /// ansonsten <b>false</b>.
    /// </returns>
    protected virtual bool IsNewItemValid(TItems item)
    {
        return true;
    }

    /// <inheritdoc/>
    public void Add(TItems item)
    {
        // A duplicate is ignored, but ItemsChanged still fires with hasChanged false.
        if (this._items.Contains(item))
        {
            this.OnItemsChanged(false);
            return;
        }

        if (!IsNewItemValid(item))
        {
            // The parameter name is passed as the message argument here.
            throw new ArgumentException(nameof(item));
        }

        this._items.Add(item);
        this.OnItemsChanged(true);
    }

    /// <inheritdoc/>
    public void Clear()
    {
        // Clearing a non-empty list also resets Value to its default, after ItemsChanged has
        // fired; an empty list only raises an unchanged event.
        if (this._items.Count > 0)
        {
            this._items.Clear();
            this.OnItemsChanged(true);
            // Goes through the validating setter, so a subclass that rejects the default keeps its
            // old Value.
            this.Value = default;
        }
        else
        {
            this.OnItemsChanged(false);
        }
    }

    /// <summary>
    /// Entfernt aus dem internen Speicher alle Einträge, welche keine zugelässigen Items mehr sind.
    /// </summary>
    protected abstract void RemoveInvalidItems();

    /// <inheritdoc/>
    public void Remove(TItems item)
    {
        // List.Remove deletes only the first match and returns false when the item is missing, in
        // which case the selection stays untouched.
        bool hasChanged = this._items.Remove(item);
        this.OnItemsChanged(hasChanged);

        if (hasChanged)
        {
            // The subclass drops selections that refer to the removed item.
            this.RemoveInvalidItems();
        }
    }

    /// <summary>
    /// Überträgt das angegebenen <see cref="IState"/>-Objekt in den Zustand dieses Objektes.
    /// </summary>
    /// <param name="state">
    /// Das einzuspielende <see cref="IState"/>-Objekt.
    /// </param>
    protected void ApplyCollectionSettingState(IState state)
    {
        // The origin is checked on the collection snapshot and again on the nested setting
        // snapshot; both refer to this instance.
        this.ValidateStateOrigin(state);

        MementoState memento = (MementoState) state;
        // Copies the stored list, so later changes to this setting do not alter the snapshot and
        // it can be applied more than once.
        this._items = memento.Items.ToList();

        // Applied after the items and without validation or ValueChanged, so the restored value is
        // not checked against the restored items.
        this.ApplySettingState(memento.SettingState);
    }

    /// <summary>
    /// Ruft ein <see cref="IState"/>-Objekt mit dem aktuellen Zustand der Einstellung ab.
    /// </summary>
    /// <returns>
    /// Das abgefragte <see cref="IState"/>-Objekt.
    /// </returns>
    protected IState GetCollectionSettingState()
    {
        // Items.ToList makes a copy, so the snapshot is independent of later Add and Remove calls.
        return new MementoState(this.Items.ToList(), this.GetSettingState(), this);
    }

    /// <summary>
    /// Löst das Ereignis <see cref="ItemsChanged"/> aus.
    /// </summary>
    /// <param name="hasChanged">
    /// Gibt an, ob der Inhalt verändert wurde (<see langword="true"/>) oder nicht (<see langword="false"/>).
    /// </param>
    protected virtual void OnItemsChanged(bool hasChanged)
    {
        // Raised even when nothing changed; subscribers must check HasChanged.
        this.ItemsChanged?.Invoke(this, new ChangedEventArgs(hasChanged));
    }

    #endregion

    #region Nested type: MementoState

    /// <summary>
    /// Hält den aktuellen Status der Einstellung fest.
    /// </summary>
    private class MementoState: IState
    {
        #region Properties

        /// <summary>
        /// Gibt die enthaltenen Einstell-Items zurück.
        /// </summary>
        public List<TItems> Items { get; }

        /// <summary>
        /// Gibt den Wert-<see cref="IState"/> der Einstellung zurück.
        /// </summary>
        /// <value>
        /// Der <see cref="IState"/>.
        /// </value>
        public IState SettingState { get; }

        /// <summary>
        /// Gibt die ursprüngliche Quelle des Queuing-Status zurück.
        /// </summary>
        /// <remarks>
        /// Diese Eigenschaft wird genutzt, um zu verhindern, dass ein Queuing-Status von einem falschen
        /// Objekt eingespielt wird.
        /// </remarks>
        public object Origin { get; }

        #endregion

        #region Construction

        /// <summary>
        /// Initialisiert eine neue Instanz von <see cref="MementoState"/> mit den angegebenen Daten.
        /// </summary>
        /// <param name="items">
        /// Liste der Items.
        /// Niemals null.
        /// </param>
        /// <param name="settingState">
        /// Einstellungs-Status.
        /// Niemals null.
        /// </param>
        /// <param name="origin">
        /// Status-Quelle.
        /// Niemals null.
        /// </param>
        public MementoState(List<TItems> items, IState settingState, object origin)
        {
            this.Items = items;
            this.SettingState = settingState;
            this.Origin = origin;
        }

        #endregion
    }

    #endregion
}
