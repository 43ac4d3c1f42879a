/*
 * Controls Windows services on the local machine by name through ServiceController, and installs
 * or uninstalls a service executable through ManagedInstallerClass. Status reads swallow errors
 * and fall back to ServiceStatus.None, which IsServiceInstalled and the text lookups rely on. The
 * start, stop, pause, continue and command methods let controller exceptions reach the caller.
 * Each call opens and disposes its own controller, so no state is kept between calls.
 */
using System;
using System.Configuration.Install;
using System.ServiceProcess;

namespace SELVOLIO.SA.Core
{
    public class ServiceHelper
    {
        /// <summary>
        /// "." names the local computer for ServiceController.
        /// </summary>
        private const string LOCAL_MACHINENAME = ".";

        /// <summary>
        /// Any exception while opening or querying the controller, such as one for an unknown
        /// service name, leaves ServiceStatus.None; otherwise the controller's status is cast by
        /// numeric value into ServiceStatus.
        /// </summary>
        public static ServiceStatus GetServiceStatus(string serviceName)
        {
            ServiceStatus status = ServiceStatus.None;

            try
            {
                using (ServiceController servciceController = 
                       new ServiceController(serviceName, ServiceHelper.LOCAL_MACHINENAME))
                {
                    status = (ServiceStatus)servciceController.Status;
                    servciceController.Dispose();
                }
            }
            catch { }

            return status;
        }

        public static string GetServiceStatusText(string serviceName)
        {
            return ServiceHelper.GetServiceStatusText(ServiceHelper.GetServiceStatus(serviceName));
        }

        /// <summary>
        /// The text is EnumHelper.GetEnumDescription applied to the enum value.
        /// </summary>
        public static string GetServiceStatusText(ServiceStatus serviceStatus)
        {
            return EnumHelper.GetEnumDescription(serviceStatus);
        }

        /// <summary>
        /// Runs the installers found in the executable, as InstallUtil would.
        /// </summary>
        public static void InstallService(string serviceExecutable)
        {
            ManagedInstallerClass.InstallHelper(new string[] { serviceExecutable });
        }

        /// <summary>
        /// True for any status other than None, so a status query that fails for any reason also
        /// reads as not installed.
        /// </summary>
        public static bool IsServiceInstalled(string serviceName)
        {
            return (ServiceHelper.GetServiceStatus(serviceName) != ServiceStatus.None);
        }

        /// <summary>
        /// Throws InvalidOperationException when the service cannot pause and continue. It waits
        /// only if wait is true and timeOutMS is positive, and WaitForStatus throws a
        /// System.ServiceProcess.TimeoutException if Running is not reached in time.
        /// </summary>
        public static void Service_Continue(string serviceName, bool wait, int timeOutMS)
        {
            using (ServiceController servciceController =
                    new ServiceController(serviceName, ServiceHelper.LOCAL_MACHINENAME))
            {
                if (servciceController.CanPauseAndContinue)
                {
                    servciceController.Continue();
                    if (wait && timeOutMS > 0)
                    {
                        servciceController.WaitForStatus(ServiceControllerStatus.Running,
                            TimeSpan.FromMilliseconds(timeOutMS));
                    }
                    servciceController.Dispose();
                }
                else
                {
                    servciceController.Dispose();
                    throw new InvalidOperationException("Not allowed to continue service.");
                }
            }
        }

        /// <summary>
        /// Follows the same capability check and waiting rules as Service_Continue, but waits for
        /// Paused.
        /// </summary>
        public static void Service_Pause(string serviceName, bool wait, int timeOutMS)
        {
            using (ServiceController servciceController =
                    new ServiceController(serviceName, ServiceHelper.LOCAL_MACHINENAME))
            {
                if (servciceController.CanPauseAndContinue)
                {
                    servciceController.Pause();
                    if (wait && timeOutMS > 0)
                    {
                        servciceController.WaitForStatus(ServiceControllerStatus.Paused,
                            TimeSpan.FromMilliseconds(timeOutMS));
                    }
                    servciceController.Dispose();
                }
                else
                {
                    servciceController.Dispose();
                    throw new InvalidOperationException("Not allowed to pause service.");
                }
            }
        }

        /// <summary>
        /// Runs no capability check before Start, so any refusal comes straight from the controller
        /// as an exception; waiting follows the same wait and timeOutMS rules.
        /// </summary>
        public static void Service_Start(string serviceName, bool wait, int timeOutMS)
        {
            using (ServiceController servciceController =
                    new ServiceController(serviceName, ServiceHelper.LOCAL_MACHINENAME))
            {
                servciceController.Start();
                if (wait && timeOutMS > 0)
                {
                    servciceController.WaitForStatus(ServiceControllerStatus.Running,
                        TimeSpan.FromMilliseconds(timeOutMS));
                }
                servciceController.Dispose();
            }
        }

        /// <summary>
        /// Checks CanStop first, then optionally waits for Stopped under the same wait and
        /// timeOutMS rules.
        /// </summary>
        public static void Service_Stop(string serviceName, bool wait, int timeOutMS)
        {
            using (ServiceController servciceController =
                    new ServiceController(serviceName, ServiceHelper.LOCAL_MACHINENAME))
            {
                if (servciceController.CanStop)
                {
                    servciceController.Stop();
                    if (wait && timeOutMS > 0)
                    {
                        servciceController.WaitForStatus(ServiceControllerStatus.Stopped,
                            TimeSpan.FromMilliseconds(timeOutMS));
                    }
                    servciceController.Dispose();
                }
                else
                {
                    servciceController.Dispose();
                    throw new InvalidOperationException("Not allowed to stop service.");
                }
            }
        }

        /// <summary>
        /// Passes command to the service unchanged, with no check of its value here.
        /// </summary>
        public static void Service_ExecuteCommand(string serviceName, int command)
        {
            using (ServiceController servciceController =
                    new ServiceController(serviceName, ServiceHelper.LOCAL_MACHINENAME))
            {
                servciceController.ExecuteCommand(command);
                servciceController.Dispose();
            }
        }

        public static void UninstallService(string serviceExecutable)
        {
            // "/u" makes the installer run the uninstall action for the same executable.
            ManagedInstallerClass.InstallHelper(new string[] { "/u", serviceExecutable });
        }
    }
}
