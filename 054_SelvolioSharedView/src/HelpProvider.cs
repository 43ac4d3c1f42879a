/*
 * Provides Help support for any FrameworkElement through three attached properties and a
 * class-wide command binding, plus a static ShowHelp that HelpBehavior also calls. When
 * ApplicationCommands.Help is routed, the command source's visual ancestors are searched for the
 * nearest Filename, Keyword and enclosing Window. These are combined with the entry assembly's
 * file name and the window's name and title, then passed to RAHelp.ShowHelp. Failures while
 * gathering the data or showing help are logged under the "AddOns" logger rather than thrown.
 */
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Reflection;
using System.Windows;
using System.Windows.Input;
using System.Windows.Media;
using Selvolio.Central.Help;
using log4net;

namespace Selvolio.Shared.View
{
    public class HelpProvider : DependencyObject
    {
        private const string LoggerName = "AddOns";

        public static readonly DependencyProperty FilenameProperty;
        public static readonly DependencyProperty KeywordProperty;
        public static readonly DependencyProperty IsKeywordTopicIdProperty;

        /// <summary>
        /// Runs once, on the first access to any static member of HelpProvider, for example markup
        /// that sets one of its attached properties. The class binding is therefore registered only
        /// once, and only after the type has been touched.
        /// </summary>
        static HelpProvider()
        {
            FilenameProperty = DependencyProperty.RegisterAttached("Filename", typeof(string), typeof(HelpProvider));
            KeywordProperty = DependencyProperty.RegisterAttached("Keyword", typeof(string), typeof(HelpProvider));
            IsKeywordTopicIdProperty = DependencyProperty.RegisterAttached("IsKeywordTopicId", typeof(bool), typeof(HelpProvider));

            // A class binding on FrameworkElement applies to every FrameworkElement instance, so
            // sender in Executed and CanExecute is whichever element is currently handling the
            // routed command.
            CommandManager.RegisterClassCommandBinding(typeof(FrameworkElement),
                                                       new CommandBinding(ApplicationCommands.Help, Executed, CanExecute));
        }

        public static string GetFilename(DependencyObject d)
        {
            return (string)d.GetValue(FilenameProperty);
        }

        public static void SetFilename(DependencyObject d, string value)
        {
            d.SetValue(FilenameProperty, value);
        }

        public static string GetKeyword(DependencyObject d)
        {
            return (string)d.GetValue(KeywordProperty);
        }

        public static void SetKeyword(DependencyObject d, string value)
        {
            d.SetValue(KeywordProperty, value);
        }

        public static bool GetIsKeywordTopicId(DependencyObject d)
        {
            return (bool)d.GetValue(IsKeywordTopicIdProperty);
        }

        public static void SetIsKeywordTopicId(DependencyObject d, bool val)
        {
            d.SetValue(IsKeywordTopicIdProperty, val);
        }

        /// <summary>
        /// Only ever sets CanExecute to true. When no Filename is found on the element or its
        /// visual ancestors, the arguments are left untouched, so the command stays disabled unless
        /// another handler enables it.
        /// </summary>
        private static void CanExecute(object sender, CanExecuteRoutedEventArgs args)
        {
            var control = sender as FrameworkElement;

            if (control != null
                && !string.IsNullOrEmpty(FindFilename(control)))
            {
                args.CanExecute = true;
            }
        }

        private static void Executed(object sender, ExecutedRoutedEventArgs args)
        {
            // Uses OriginalSource rather than sender, so the search starts at the element that
            // raised the command, such as the focused control, and climbs from there.
            var d = args.OriginalSource as DependencyObject;
            var keyword = FindKeyword(d);
            var file = FindFilename(d);
            var window = FindWindow(d);
            // Unlike the file name and keyword, IsKeywordTopicId is read from the original source
            // only and is not inherited from ancestors.
            var isKeywordTopicId = GetIsKeywordTopicId(d);

            ShowHelp(file, keyword, isKeywordTopicId, window);
        }

        /// <summary>
        /// Builds the identifying values for RAHelp.ShowHelp. The window id is parentWindow.Name,
        /// or the window type's full name when the name is empty, and the title is
        /// parentWindow.Title. With a null parentWindow, the id becomes "?" and the title stays
        /// empty.
        /// </summary>
        internal static void ShowHelp(string file, string keyword, bool isKeywordTopicId, Window parentWindow)
        {
            // Lookup Application Info
            var sender = string.Empty;
            var appWinId = string.Empty;
            var appWinTitle = string.Empty;

            // If we're in a window
            if (parentWindow != null)
            {
                // Lookup Parent Window ID
                appWinId = parentWindow.Name;
                if (string.IsNullOrEmpty(appWinId))
                {
                    appWinId = parentWindow.GetType()?.FullName;
                }

                // Lookup Parent Window Title
                appWinTitle = parentWindow.Title;
            }
            
            // Lookup Calling Application
            try
            {
                // GetEntryAssembly can return null, for instance when managed code is started from
                // an unmanaged host, and then this line throws. The error is logged, and sender
                // later falls back to "?".
                sender = System.IO.Path.GetFileName(Assembly.GetEntryAssembly().Location);
            }
            catch (Exception e)
            {
                LogManager.GetLogger(LoggerName).Error(e.Message, e);
            }
                
            // Safe Arguments
            try
            {
                // Empty ids and sender names are replaced with "?", so RAHelp receives a non-empty
                // value for both; the file, title and keyword are passed unchanged.
                if (string.IsNullOrEmpty(appWinId))
                {
                    appWinId = "?";
                }

                if (string.IsNullOrEmpty(sender))
                {
                    sender = "?";
                }

                RAHelp.ShowHelp(sender, file, appWinId, appWinTitle, keyword);
            }
            catch (Exception e)
            {
                LogManager.GetLogger(LoggerName).Error(e.Message, e);
            }
        }

        /// <summary>
        /// Appends the keyword directly to the URL with no separator or encoding, e.g. url "base/"
        /// and keyword "Topic1" give "base/Topic1"; an empty or null keyword leaves the URL
        /// unchanged.
        /// </summary>
        internal static void OpenHelpUrl(string url, string keyword)
        {
            galvolin.common.logging.Factory.GetLogger(LoggerName, true, true);

            var online_url = url;
            if (!string.IsNullOrEmpty(keyword))
            {
                online_url += keyword;
            }

            // Open Website
            try
            {
                // A Win32Exception from Process.Start is logged as fatal and any other exception
                // as an error; neither reaches the caller.
                Process.Start(online_url);
            }
            catch(Win32Exception ex)
            {
                LogManager.GetLogger(LoggerName).Fatal(ex.Message, ex);
            }
            catch (Exception e) 
            {
                LogManager.GetLogger(LoggerName).Error(e.Message, e);
            }
        }

        /// <summary>
        /// Climbs the visual tree one parent at a time and returns the first non-empty Filename, so
        /// the nearest setting wins. Returns null once the search has passed the root without a
        /// match; FindKeyword works the same way.
        /// </summary>
        private static string FindFilename(DependencyObject sender)
        {
            if (sender == null)
            {
                return null;
            }

            var filename = GetFilename(sender);
            if (!string.IsNullOrEmpty(filename))
            {
                return filename;
            }

            return FindFilename(VisualTreeHelper.GetParent(sender));
        }

        private static string FindKeyword(DependencyObject sender)
        {
            if (sender == null)
            {
                return null;
            }

            var keyword = GetKeyword(sender);
            if (!string.IsNullOrEmpty(keyword))
            {
                return keyword;
            }

            return FindKeyword(VisualTreeHelper.GetParent(sender));
        }

        /// <summary>
        /// Returns the element itself if it is a Window, otherwise the nearest Window among its
        /// visual ancestors, or null when none is found.
        /// </summary>
        private static Window FindWindow(DependencyObject sender)
        {
            if (sender == null)
            {
                return null;
            }

            var window = sender as Window;
            if (window != null)
            {
                return window;
            }

            return FindWindow(VisualTreeHelper.GetParent(sender));
        }
    }
}
