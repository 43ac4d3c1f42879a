/*
 * Attaches to an RaWindowHeader and, once the header has loaded, adds two command bindings to the
 * header's RaWindow: ApplicationCommands.Help and RaWindowHeader.InfoCommand. Help requests read
 * the dependency properties declared here and pass them to HelpProvider.ShowHelp, with the
 * RaWindow as the parent window. The Info command hands the process's main window handle to
 * RARuntime. The Help and Infodesk flags, which both default to true, enable or disable the two
 * commands.
 */
using Selvolio.Shared.View.Controls;
using System;
using System.Windows;
using System.Windows.Input;
using System.Windows.Interactivity;

namespace Selvolio.Shared.View
{
    public class HelpBehavior : Behavior<RaWindowHeader>
    {
        /// <summary>
        /// Registered as dependency properties so they can be bound in markup; the string
        /// properties default to empty, so an unset property reads as "" rather than null.
        /// </summary>
        public static readonly DependencyProperty HelpfileProperty = DependencyProperty.Register(nameof(Helpfile), typeof(string), typeof(HelpBehavior), new PropertyMetadata(""));
        public static readonly DependencyProperty HelpUrlProperty = DependencyProperty.Register(nameof(HelpUrl), typeof(string), typeof(HelpProvider), new PropertyMetadata(""));
        /// <summary>
        /// new Guid() equals Guid.Empty, which HelpExecuted and HelpCanExecute treat as "no id
        /// given".
        /// </summary>
        public static readonly DependencyProperty HelpIdProperty = DependencyProperty.Register(nameof(HelpId), typeof(Guid), typeof(HelpBehavior), new PropertyMetadata(new Guid()));
        public static readonly DependencyProperty HelpProperty = DependencyProperty.Register(nameof(Help), typeof(bool), typeof(HelpBehavior), new PropertyMetadata(true));
        public static readonly DependencyProperty InfodeskProperty = DependencyProperty.Register(nameof(Infodesk), typeof(bool), typeof(HelpBehavior), new PropertyMetadata(true));

        public static readonly DependencyProperty KeywordProperty = DependencyProperty.Register(nameof(Keyword), typeof(string), typeof(HelpBehavior), new PropertyMetadata(""));
        /// <summary>
        /// Not interpreted here; it is passed on as the isKeywordTopicId argument of
        /// HelpProvider.ShowHelp in every branch of HelpExecuted.
        /// </summary>
        public static readonly DependencyProperty IsKeywordTopicIdProperty = DependencyProperty.Register(nameof(IsKeywordTopicId), typeof(bool), typeof(HelpBehavior), new PropertyMetadata(false));

        public string Helpfile
        {
            get { return (string)GetValue(HelpfileProperty); }
            set { SetValue(HelpfileProperty, value); }
        }

        public String HelpUrl
        {
            get { return (String)GetValue(HelpUrlProperty); }
            set { SetValue(HelpUrlProperty, value); }
        }

        public Guid HelpId
        {
            get { return (Guid)GetValue(HelpIdProperty); }
            set { SetValue(HelpIdProperty, value); }
        }

        public bool Help
        {
            get { return (bool)GetValue(HelpProperty); }
            set { SetValue(HelpProperty, value); }
        }

        public bool Infodesk
        {
            get { return (bool)GetValue(InfodeskProperty); }
            set { SetValue(InfodeskProperty, value); }
        }

        public string Keyword
        {
            get { return (string)GetValue(KeywordProperty); }
            set { SetValue(KeywordProperty, value); }
        }

        public bool IsKeywordTopicId
        {
            get { return (bool)GetValue(IsKeywordTopicIdProperty); }
            set { SetValue(IsKeywordTopicIdProperty, value); }
        }

        protected override void OnAttached()
        {
            base.OnAttached();
            // The RaWindowHeader control builds it's own window in OnApplyTemplate,
            // so the AssociatedObject is not available in OnAttached.
            AssociatedObject.Loaded += AssociatedObject_Loaded;
        }

        private void AssociatedObject_Loaded(object sender, RoutedEventArgs e)
        {
            try
            {
                // Unsubscribes first, because Loaded can fire more than once for the same element
                // and each run would otherwise add duplicate bindings to the window.
                AssociatedObject.Loaded -= AssociatedObject_Loaded;
                var helpBindung = new CommandBinding(ApplicationCommands.Help, HelpExecuted, HelpCanExecute);
                // The bindings are added to the RaWindow, so they handle the commands routed
                // inside that window. If RaWindow is null here, the exception is swallowed by the
                // catch below and no binding is added.
                AssociatedObject.RaWindow.CommandBindings.Add(helpBindung);

                var infoBindung = new CommandBinding(RaWindowHeader.InfoCommand, InfoExecuted, InfoCanExecute);
                AssociatedObject.RaWindow.CommandBindings.Add(infoBindung);
            }
            // Give MS Expression Design a chance to display the page.
            catch (Exception) { }
        }

        /// <summary>
        /// Chooses one of three sources in priority order. For example, with HelpUrl "x" and a
        /// HelpId set, the call is still ShowHelp("x", Keyword, ...). Only when HelpUrl is empty
        /// does a non-empty HelpId, in its string form, replace Keyword, and in that case Helpfile
        /// is passed as the file.
        /// </summary>
        private void HelpExecuted(object sender, ExecutedRoutedEventArgs e)
        {
            // HelpUrl is used preferentially over the Helpfile property
            if (!String.IsNullOrEmpty(HelpUrl))
            {
                // HelpUrl is passed in the file position of ShowHelp, so it reaches
                // RAHelp.ShowHelp as the file argument.
                HelpProvider.ShowHelp(HelpUrl, Keyword, IsKeywordTopicId, AssociatedObject.RaWindow);
            }
            // If the HelpId is specified, it is used preferentially over the Keyword property
            else if (HelpId != Guid.Empty)
            {
                HelpProvider.ShowHelp(Helpfile, HelpId.ToString(), IsKeywordTopicId, AssociatedObject.RaWindow);
            }
            else
            {
                HelpProvider.ShowHelp(Helpfile, Keyword, IsKeywordTopicId, AssociatedObject.RaWindow);
            }
        }

        private void HelpCanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            // The user is not allowed to use the help.
            if (!Help)
            {
                e.CanExecute = false;
            }
            // One of the following properties must be specified in markup in oder to perform help requests.
            else
            {
                // Keyword alone does not enable the command; an id, a URL or a Helpfile with
                // non-whitespace characters is required. Helpfile is checked with
                // IsNullOrWhiteSpace, but HelpUrl only with IsNullOrEmpty.
                e.CanExecute = HelpId != Guid.Empty || !String.IsNullOrEmpty(HelpUrl) || !String.IsNullOrWhiteSpace(Helpfile);
            }
        }

        private void InfoCanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            // The user may open an infodesk topic.
            e.CanExecute = Infodesk;
        }

        private void InfoExecuted(object sender, ExecutedRoutedEventArgs e)
        {
            // The handle is formatted as eight uppercase hex digits, e.g. 0x1A2B becomes
            // "00001A2B"; a process without a main window yields "00000000".
            var handleAsHex = System.Diagnostics.Process.GetCurrentProcess().MainWindowHandle.ToString("X8");
            // The command text starts with the same ALTGRF1 prefix that
            // RaShortcuts.CreateMessageText builds for Alt+F1, followed by one space and the
            // handle.
            galvolin.common.ramain.RARuntime.Instance.RASendTo32RA("", $"ALTGRF1 {handleAsHex}", "");
        }
    }
}
