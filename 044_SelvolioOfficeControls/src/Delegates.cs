/*
 * Declares a void callback type that takes one placeholder string.
 */
namespace Selvolio.Office.Controls
{
    public delegate void Notify(string placeholder);
}
