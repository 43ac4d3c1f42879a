// Stand-in for the suite's service context, push service client and SQL module conversion client
// (the push and conversion services are servers that cannot be had here). Notifications go through
// an in-process hub; the conversion client, finding no conversion service, reports that as the
// error of the update it was asked to start, so that a waiting caller ends.
using System;
using System.Collections.Generic;

namespace Selvolio.Communication.Base.UserSettings
{
    /// <summary>The user and workstation a service call is made for.</summary>
    public interface IUserSettings
    {
        string UserName { get; }
        string MachineName { get; }
    }
}

namespace Selvolio.Context.DI.Framework
{
    /// <summary>The dependency injection of the .NET Framework programs.</summary>
    public class NETFrameworkInjection
    {
    }
}

namespace Selvolio.Context.Implementation
{
    using Selvolio.Communication.Base.UserSettings;

    public class StandardDataAccessor
    {
        private class GeneralContext : IUserSettings
        {
            public string UserName => Environment.UserName;
            public string MachineName => Environment.MachineName;
        }

        public IUserSettings GetGeneralContext(DI.Framework.NETFrameworkInjection injection)
        {
            return new GeneralContext();
        }
    }
}

namespace Selvolio.Context.Interface.Service
{
    public static class PushServiceHubDefinition
    {
        public const string SqlBatchConversion = "SqlBatchConversion";
    }
}

namespace Selvolio.Push.Service.Client
{
    using Selvolio.Communication.Base.UserSettings;

    public class PushServiceClient
    {
        private static readonly Dictionary<string, List<object>> Observers = new Dictionary<string, List<object>>();

        public PushServiceClient(IUserSettings userSettings)
        {
        }

        /// <summary>Passes the hub's notifications of that name to the observer until the result is disposed.</summary>
        public IDisposable RegisterReceiveNotification<T>(string hub, string eventName, IObserver<T> observer)
        {
            var key = hub + "/" + eventName;
            lock (Observers)
            {
                if (!Observers.TryGetValue(key, out var list)) Observers[key] = list = new List<object>();
                list.Add(observer);
            }
            return new Registration(() => { lock (Observers) Observers[key].Remove(observer); });
        }

        internal static List<IObserver<T>> ObserversOf<T>(string hub, string eventName)
        {
            var result = new List<IObserver<T>>();
            lock (Observers)
                if (Observers.TryGetValue(hub + "/" + eventName, out var list))
                    foreach (var o in list)
                        if (o is IObserver<T> typed) result.Add(typed);
            return result;
        }

        private class Registration : IDisposable
        {
            private Action _remove;
            public Registration(Action remove) { _remove = remove; }
            public void Dispose() { _remove?.Invoke(); _remove = null; }
        }
    }
}

namespace Selvolio.Conversion.Interface.Events
{
    /// <summary>A step of a running conversion.</summary>
    public class ConversionProgress
    {
        public string Module { get; set; }
        public int Percent { get; set; }
        public string Message { get; set; }
    }
}

namespace Selvolio.Conversion.Service.Client
{
    using Selvolio.Communication.Base.UserSettings;
    using Selvolio.Conversion.Interface.Events;
    using Selvolio.Push.Service.Client;
    using Selvolio.Context.Interface.Service;

    public class ProgressReportInfo
    {
        public string EventName { get; set; }
    }

    public class ConversionStartInfo
    {
        public string Module { get; set; }
        public ProgressReportInfo ProgressReportInfo { get; set; }
    }

    public class SqlModuleConversionClient
    {
        public SqlModuleConversionClient(IUserSettings userSettings)
        {
        }

        /// <summary>Names the notifications under which the module's update reports its progress.</summary>
        public ConversionStartInfo PrepareUpdateModule(string module)
        {
            return new ConversionStartInfo { Module = module, ProgressReportInfo = new ProgressReportInfo { EventName = "UpdateModule." + module } };
        }

        public void StartUpdateModule(string module)
        {
            var error = new InvalidOperationException("Der Konvertierungsdienst ist nicht erreichbar; das Modul " + module + " wurde nicht aktualisiert.");
            foreach (var observer in PushServiceClient.ObserversOf<ConversionProgress>(PushServiceHubDefinition.SqlBatchConversion, "UpdateModule." + module))
                observer.OnError(error);
        }
    }
}
