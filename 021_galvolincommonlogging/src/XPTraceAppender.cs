/*
 * Forwards log4net events to an XPTrace monitor. Plain messages are written as "Level: text".
 * XPTraceObject messages are written only when the XPTrace instance reports their debug category
 * as enabled, with a function label and up to three message arguments. Setting Modul creates the
 * XPTrace instance if none is assigned, so without that or an explicit XPTrace every event is
 * dropped.
 */
using log4net.Appender;
using log4net.Core;
using galvolin.common.xptrace;
using System;
using System.Linq;
using System.Reflection;
using System.Text;
using log4net;
using galvolin.common.contracts;

namespace galvolin.common.logging
{
	public class XPTraceAppender : AppenderSkeleton
	{
		/// <summary>
		/// Simple name of the assembly whose code creates the appender, cut to its last dot
		/// segment, e.g. "logging" from "galvolin.common.logging, Version=...".
		/// </summary>
		private readonly string myName = Assembly.GetCallingAssembly().FullName.Split(',')[0].Split('.').Last();

		private XPtraceAssemblyDebug _Modul = XPtraceAssemblyDebug.Log4Net;

		protected override void Append(LoggingEvent loggingEvent)
		{
			if (loggingEvent == null)
			{
				return;
			}
			if (XPTrace == null)
			{
				return;
			}

			// Any exception from formatting or from XPTrace is swallowed, so logging never fails
			// the caller.
			try
			{
				if (loggingEvent.MessageObject == null || !(loggingEvent.MessageObject is XPTraceObject))
				{
					XPTrace.Monitor(loggingEvent.Level.DisplayName + ": " + loggingEvent.RenderedMessage);
					return;
				}
				// The default function name is the last two logger name segments, e.g.
				// "galvolin.common.Foo" gives "common.Foo".
				var current = Utils.SkipParts(loggingEvent.LoggerName, '.', 2);
				var message = loggingEvent.MessageObject as XPTraceObject;
				string[] messages;

				// An empty or missing message list becomes one empty string, so Monitor always
				// gets at least one message.
				if (message.Messages == null || message.Messages.Length == 0)
					messages = new[] { string.Empty };
				else
					messages = message.Messages;

				if (XPTrace.RADebugFlag(message.XPtraceSysDebug))
				{
					string function;

					if (!string.IsNullOrEmpty(message.Funktion))
						function = message.Funktion;
					else
						function = current;

					// The level is prefixed to the function label, e.g. "DEBUG: common.Foo".
					function = loggingEvent.Level.DisplayName + ": " + function;

					switch (messages.Length)
					{
						case 0:
							XPTrace.Monitor(function, messages[0]);
							break;
						case 1:
							XPTrace.Monitor(function, messages[0]);
							break;
						case 2:
							XPTrace.Monitor(function, messages[0], messages[1]);
							break;
						case 3:
							XPTrace.Monitor(function, messages[0], messages[1], messages[2]);
							break;
						default:
							// With more than three messages, the first is passed alone and the
							// rest are joined with spaces, e.g. a, b, c, d gives Monitor(function,
							// "a", "b c d").
							StringBuilder params1 = new StringBuilder(messages[1]);
							string param = string.Empty;
							for (int i = 2; i < messages.Length; i++)
							{
								params1.Append(" ");
								params1.Append(messages[i]);
							}
							param = params1.ToString();
							XPTrace.Monitor(function, messages[0], param);
							break;
					}
				}
			}
			catch { }
		}

		/// <summary>
		/// Informationsausgabe.
		/// </summary>
		/// <returns>String.</returns>
		public override string ToString()
		{
			return myName;
		}

		public XPTrace XPTrace { get; set; }

		public XPtraceAssemblyDebug Modul
		{
			get
			{
				return _Modul;
			}

			set
			{
				// An existing XPTrace keeps its other settings and only switches its module.
				_Modul = value;

				if (XPTrace == null)
				{
					XPTrace = new XPTrace(string.Empty, _Modul);
				}
				else
				{
					XPTrace.AssemblyDebug = _Modul;
				}
			}
		}
	}
}
