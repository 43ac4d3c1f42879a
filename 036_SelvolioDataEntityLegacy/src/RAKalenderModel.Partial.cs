namespace Selvolio.Data.Entity.Legacy
{
}
