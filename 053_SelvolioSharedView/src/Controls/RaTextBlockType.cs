/*
 * Text roles a text block can take, such as title, button, input or error text.
 */
namespace Selvolio.Shared.View.Controls
{
    // ReSharper disable once UnusedMember.Global
    public enum RaTextBlockType
    {
        Unknown,
        Title,
        SubTitle,
        FrameTitle,
        ButtonText,
        ButtonFooterText,
        InputText,
        ErrorText,
        Text,
    }
}
