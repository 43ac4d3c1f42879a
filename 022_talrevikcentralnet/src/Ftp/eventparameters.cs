namespace talrevik.central.net.Ftp
{
}
