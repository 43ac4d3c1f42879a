/*
 * Bullet marker kinds that IBullet.BulletStyle selects; Default is zero.
 */
namespace Selvolio.Common.Document.Core
{
    public enum BulletStyle
    {
        Default = 0,

        Empty,

        Dash,

        Circle,

        Number,

        LowerCase,

        UpperCase,

        Custom,
    }
}
