using System.Diagnostics;
using System.Reflection;

namespace talrevik.business.epostfach.core.Framework
{
    /// <summary>
    /// Names of the method that called the method asking (for the framework's log lines).
    /// </summary>
    public static class CStaticReflection
    {
        /// <summary>
        /// "Class.Method" of the caller's caller.
        /// </summary>
        public static string shortCallerName()
        {
            MethodBase m = new StackFrame(2, false).GetMethod();
            return m == null ? string.Empty : m.DeclaringType?.Name + "." + m.Name;
        }

        /// <summary>
        /// "Namespace.Class.Method" of the caller's caller.
        /// </summary>
        public static string fullCallerName()
        {
            MethodBase m = new StackFrame(2, false).GetMethod();
            return m == null ? string.Empty : m.DeclaringType?.FullName + "." + m.Name;
        }
    }
}
