/*
 * Flags for which pages show a part: the first, the following ones, or both as AllPages.
 */
using System;

namespace Selvolio.Common.Document.Core
{
    [Flags()]
    public enum ShowInDocument
    {
        None = 0,

        FirstPage = 1,

        FromSecondPage = 2,

        AllPages = 1 + 2,

        // The printing part names these so.
        Nothing = None,

        OnFirstPage = FirstPage,

        OnFollowingPages = FromSecondPage,
    }
}
