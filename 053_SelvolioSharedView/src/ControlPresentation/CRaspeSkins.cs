namespace Selvolio.Shared.View.ControlPresentation
{
    /// <summary>
    /// Numbers of the skin parameters (RARuntime.RADat) that the menu-bar presentation reads: the "#nnnnn"
    /// switch list, the presentation mode and the display options (letters; "I" for text, as the footer reads it).
    /// </summary>
    internal static class CRaspeSkins
    {
        public const int USETEXTONLYMENUBARITEMS_VARNUM = 283;
        public const int MENUBARITEMS_PRESENTATION_VARNUM = 250;
        public const int MENUBARITEMS_DISPLAYOPTIONS_VARNUM = 249;
    }
}
