namespace talrevik.business.epostfach.core.Framework.TDefines
{
    /// <summary>
    /// Definitions of the E-Postfach (the files name TIncomingMessageDataMode; they use none of its values).
    /// </summary>
    public static class TEPFDefines
    {
        public enum TIncomingMessageDataMode
        {
        }
    }
}
