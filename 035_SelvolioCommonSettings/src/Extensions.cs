using System;
using System.Collections;
using System.Linq;
using System.Text;
using Selvolio.Common.Settings.ContainerModel;

// ReSharper disable once CheckNamespace
namespace Selvolio.Common.Settings;

/// <summary>
/// Extension-Methoden für Einstellungsobjekte.
/// </summary>
public static class Extensions
{
    #region Constants

    /// <summary>
    /// Nachricht, dass der gegebene Memento-Status ungültig ist.
    /// </summary>
    private const string MESSAGE_MEMENTO_HAS_WRONG_SOURCE = "Der eingespielte IState hat die falsche Quelle!";

    /// <summary>
    /// Nachricht für einen null-Memento-Status.
    /// </summary>
    private const string MESSAGE_MEMENTO_NULL = "Der eingespielte IState ist null!";

    #endregion

    /// <summary>
    /// Guards every ApplyState path: a null state throws ArgumentNullException, and a state is
    /// accepted only when its Origin is this exact instance (reference identity, not Equals), so a
    /// snapshot taken from one setting can never be replayed onto another, even an equal one.
    /// </summary>
    internal static void ValidateStateOrigin(this IMemento validatee, IState state)
    {
        if (state == null)
        {
            // The constant message is passed as the parameter-name argument of
            // ArgumentNullException, so it shows up as ParamName rather than as the exception
            // message.
            throw new ArgumentNullException(MESSAGE_MEMENTO_NULL);
        }

        // ReferenceEquals is deliberate: two settings with the same label and value are still
        // different origins here.
        if (!ReferenceEquals(state.Origin, validatee))
        {
            throw new InvalidOperationException(MESSAGE_MEMENTO_HAS_WRONG_SOURCE);
        }
    }

    /// <summary>
    /// Gibt die tief aufgelösten Werte einer <see cref="IContainerBase"/> zurück.
    /// </summary>
    /// <param name="container">
    /// Der Start-<see cref="IContainerBase"/>.
    /// </param>
    /// <returns>
    /// Zeichenkette mit einer Auflistung der enthaltenen Einstellungen (inklusive <b>nested containers</b>).
    /// </returns>
    public static string GetDetailedInfo(this IContainerBase container)
    {
        StringBuilder builder = new();
        // Recursion starts at level 0, so the top container has no indent and each nested
        // ContainerContainer adds four spaces.
        AddToStringBuilder(builder, container, 0);

        return builder.ToString();
    }

    /// <summary>
    /// Fügt dem angegebenem <see cref="StringBuilder"/> die Details eines <see cref="IContainerBase"/> hinzu.
    /// </summary>
    /// <param name="builder">
    /// Der <see cref="StringBuilder"/>.
    /// </param>
    /// <param name="container">
    /// Der <see cref="IContainerBase"/>.
    /// </param>
    /// <param name="level">
    /// Die aktuelle Einrückungsstufe.
    /// </param>
    private static void AddToStringBuilder(StringBuilder builder, IContainerBase container, int level)
    {
        // Indent width is 4 spaces per level; at level 2 the header gets 8 spaces and its settings
        // 10.
        string leadingSpacing = new string(' ', 4 * level);
        builder.AppendLine(leadingSpacing + "[" + container.Label + "]");

        // Only SettingContainer and ContainerContainer are expanded; any other IContainerBase
        // prints just its bracketed label.
        if (container is SettingContainer settingContainer)
        {
            foreach (ISetting setting in settingContainer.Settings)
            {
                // Toggleable settings also print their IsActive flag; their Value is the inner
                // ISetting, which GetValueString unwraps.
                if (setting is IToggleableBase toggle)
                {
                    builder.AppendLine($"{leadingSpacing}  {toggle.Label}: (Active:{toggle.IsActive}) {GetValueString(toggle.Value)}");
                }
                else
                {
                    builder.AppendLine(leadingSpacing + "  " + setting.Label + ": " + GetValueString(setting.Value));
                }
            }
        }
        else if (container is ContainerContainer innerContainer)
        {
            foreach (IContainerBase item in innerContainer.Items)
            {
                AddToStringBuilder(builder, item, level + 1);
            }
        }
    }

    /// <summary>
    /// Ermittelt einen String für einen Wert.
    /// </summary>
    /// <param name="value">
    /// Der <see cref="object"/>.
    /// </param>
    /// <returns>
    /// Wert als <see cref="string"/>.
    /// </returns>
    private static string GetValueString(object value)
    {
        // String is tested before IEnumerable because a string is itself enumerable and would
        // otherwise be printed character by character.
        if (value is string s)
        {
            return s;
        }
        // Unwraps a nested setting (as held by a Toggleable) to print its value instead of its
        // ToString.
        if (value is ISetting setting)
        {
            return GetValueString(setting.Value);
        }
        if (value is IEnumerable enumerable)
        {
            // Collections are flattened recursively, e.g. a ManyOfMany with {1, 2} prints "1, 2";
            // an empty collection prints an empty string, not "<leer>".
            return string.Join(", ", enumerable.Cast<object>().Select(x => GetValueString(x)));
        }
        // Only a null value prints "<leer>".
        return value?.ToString() ?? "<leer>";
    }
}
