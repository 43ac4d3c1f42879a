/*
 * Selects whether a date-time box edits a date, a time, or both.
 */
namespace Selvolio.Shared.View.Controls
{
    public enum RaDateTimeBoxType
    {
        Date,
        Time,
        DateTime,
    }
}
