namespace Selvolio.Kostenrisiko.Wpf.Helpers
{
    using galvolin.common.logging;
    using log4net;

    /// <summary>
    /// The application's logger, from the suite's logging (galvolin.common.logging).
    /// </summary>
    public static class LoggerFactory
    {
        public static ILog GetLogger()
        {
            return Factory.GetLogger("Kostenrisiko", false, false);
        }
    }
}
