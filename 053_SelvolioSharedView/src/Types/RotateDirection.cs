namespace Selvolio.Shared.View.Types
{
    // ReSharper disable once UnusedMember.Global
    public enum RotateDirection
    {
        ClockWise,
        CounterClockWise,
    }
}
