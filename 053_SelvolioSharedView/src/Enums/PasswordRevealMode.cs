/*
 * Choices for when a password field reveals its contents.
 */
namespace Selvolio.Shared.View.Enums
{
    public enum PasswordRevealMode
    {
        Automatic,
        Always,
        Never,
    }
}
