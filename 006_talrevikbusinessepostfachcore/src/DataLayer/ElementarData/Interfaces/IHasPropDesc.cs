/*
 * Returns a CPropDesc for a property named by a lambda, such as getPropDesc(() => sAkte), so
 * callers pick it without a string.
 */
using System;
using System.Linq.Expressions;

namespace talrevik.business.epostfach.core.DataLayer.ElementarData.Interfaces
{
    public interface IHasPropDesc
    {
        CPropDesc getPropDesc<T> (Expression<Func<T>> prop);

    }
}
