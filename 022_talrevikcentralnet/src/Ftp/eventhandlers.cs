namespace talrevik.central.net.Ftp
{
    using talrevik.central.net.Ftp;

    /// <summary>
    /// Deklariert das Prozedurformat zum Empfang von Error-Ereignissen.
    /// </summary>
    public delegate void ErrorEventHandler(object sender, Error_EventArgs e);

    /// <summary>
    /// Deklariert das Prozedurformat zum Empfang von Log-Ereignissen.
    /// </summary>
    public delegate void LogEventHandler(object sender, Log_EventArgs e);

    /// <summary>
    /// Deklariert das Prozedurformat zur Empfang von ValidateIP -Ereignissen.
    /// </summary>
    public delegate void ValidateIPHandler(object sender, ValidateIP_EventArgs e);
}
