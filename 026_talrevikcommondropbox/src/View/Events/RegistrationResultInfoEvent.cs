/*
 * Declares a parameterless callback that returns the text for the wizard's registration-result
 * page.
 */
namespace talrevik.common.dropbox.View.Events
{
  public delegate string RegistrationResultInfoEvent();
}
