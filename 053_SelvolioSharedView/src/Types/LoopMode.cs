/*
 * Looping modes, each carrying a German display text in its Description attribute.
 */
using System.ComponentModel;

namespace Selvolio.Shared.View.Types
{
    // ReSharper disable once UnusedMember.Global
    public enum LoopMode
    {
        [Description("Einmalig")]
        Once,
        
        [Description("Unendlich")]
        Infinite,
        
        [Description("Manuell")]
        Manual,
    }
}
