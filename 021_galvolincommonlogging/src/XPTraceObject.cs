/*
 * Carries a function name, message texts and a debug category to XPTraceAppender as a log4net
 * message object. Every constructor funnels into the one taking a category and a string array,
 * which uses the first string as the function name and the rest as messages. The object overloads
 * convert each argument with ToString first.
 */
using System;
using System.Linq;
using galvolin.common.contracts;

namespace galvolin.common.logging
{
    public class XPTraceObject
    {
        public XPTraceObject(string message) : this(new[] { message })
        {
        }

        public XPTraceObject(XPtraceSysDebug xptraceSysDebug, string message) : this(xptraceSysDebug, new[] { message })
        {
        }

        /// <summary>
        /// Without a category, XPtraceSysDebug.None is used.
        /// </summary>
        public XPTraceObject(params string[] messages) : this(XPtraceSysDebug.None, messages)
        {
        }

        public XPTraceObject(XPtraceSysDebug xptraceSysDebug, params string[] messages)
        {
            // E.g. ("Load", "a", "b") gives Funktion "Load" and Messages ["a", "b"], while a
            // single string becomes the function name with no messages. An empty array leaves both
            // null, which the appender treats as one empty message.
            if (messages.Length > 0)
            {
                Funktion = messages[0];
                Messages = messages.Skip(1).ToArray();
            }

            XPtraceSysDebug = xptraceSysDebug;
        }

        public XPTraceObject(object message) : this(ConvertObjectToString(message))
        {
        }

        public XPTraceObject(XPtraceSysDebug xptraceSysDebug, object message) : this(xptraceSysDebug, new[] { ConvertObjectToString(message) })
        {
        }

        public XPTraceObject(params object[] messages) : this(Array.ConvertAll(messages, ConvertObjectToString))
        {
        }

        public XPTraceObject(XPtraceSysDebug xptraceSysDebug, params object[] messages) : this(xptraceSysDebug, Array.ConvertAll(messages, ConvertObjectToString))
        {
        }

        private static string ConvertObjectToString(object message)
        {
            return message.ToString();
        }

        public override string ToString()
        {
            return (string.IsNullOrEmpty(Funktion) ? string.Empty : Funktion)
                   + ", " + string.Join(", ", Messages);
        }

        public string Funktion { get; private set; }
        public string[] Messages { get; set; }
        public XPtraceSysDebug XPtraceSysDebug { get; set; }
    }
}
