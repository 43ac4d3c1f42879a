/*
 * Starts the WPF application. On startup it runs the start accelerator and the assembly resolver,
 * then decides once whether the app runs standalone. It also logs unhandled dispatcher exceptions
 * and sets the default element language to the current culture. All of this happens before
 * base.OnStartup runs.
 */
namespace Selvolio.Kostenrisiko.Wpf
{
    using System;
    using System.Diagnostics.Contracts;
    using System.IO;
    using System.Windows;
    using System.Windows.Markup;
    using System.Windows.Threading;
    using Selvolio.Common.AssemblyResolveHelper;
    using Selvolio.Kostenrisiko.Wpf.Helpers;
    using SELVOLIO.SA.Core;

    public partial class App
    {
        /// <summary>
        /// Set once in OnStartup. MainWindow reads it to hide the Eakte and EBrief buttons and to
        /// switch title and icon.
        /// </summary>
        public static bool IsStandalone { get; private set; }

        protected override void OnStartup(StartupEventArgs e)
        {
            AppStartAccelerator.Start();
            AssemblyResolver.Init();

            TestForStandaloneOrIDE();

            this.DispatcherUnhandledException += this.App_DispatcherUnhandledException;
            // Changes the default Language of every FrameworkElement, so bindings format numbers
            // and dates with the current culture instead of en-US.
            FrameworkElement.LanguageProperty.OverrideMetadata(typeof(FrameworkElement), new FrameworkPropertyMetadata(XmlLanguage.GetLanguage(System.Globalization.CultureInfo.CurrentCulture.Name)));
            base.OnStartup(e);
        }

        /// <summary>
        /// The app counts as standalone unless the base directory is named "selvolionet" (any case).
        /// Outside that directory, an "ide.flg" file there also counts as not standalone.
        /// </summary>
        private void TestForStandaloneOrIDE()
        {
            const string SELVOLIONET = "selvolionet";

            var currentDir = AppDomain.CurrentDomain.BaseDirectory;

            // Only the last segment of the base directory is compared, so any parent path is
            // ignored.
            IsStandalone = !string.Equals(new DirectoryInfo(currentDir).Name, SELVOLIONET, StringComparison.OrdinalIgnoreCase);

            if (IsStandalone)
            {
                IsStandalone = !File.Exists(Path.Combine(currentDir, "ide.flg"));
            }
        }

        private void App_DispatcherUnhandledException(object sender, DispatcherUnhandledExceptionEventArgs e)
        {
            // Errors while logging are swallowed so the handler itself never throws. e.Handled is
            // left false, so WPF's default handling still follows.
            try
            {
                LoggerFactory.GetLogger().Error("Unhandled exception", e.Exception);
            }
            catch (Exception)
            {
            }
        }
    }
}
