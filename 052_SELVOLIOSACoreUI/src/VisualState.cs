/*
 * Button display states numbered 0 to 4, with pressed-and-hovered kept separate.
 */
namespace SELVOLIO.SA.Core.UI {
    public enum VisualState {
        Normal = 0,
        Disabled = 1,
        Pressed = 2,
        MouseOver = 3,
        PressedAndOver = 4,
    }
}
