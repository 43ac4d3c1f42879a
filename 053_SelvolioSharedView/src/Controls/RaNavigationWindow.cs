/*
 * Window whose template hosts a navigation Frame: once the template is applied it exposes that
 * Frame's NavigationService and, after each completed navigation, copies the loaded content into
 * the window's own Content.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Navigation;

namespace Selvolio.Shared.View.Controls
{
    [TemplatePart(Name = PartNavWinFrame, Type = typeof(Frame))]
    public class RaNavigationWindow : RaWindow
    {
        private const string PartNavWinFrame = "PART_NavWinFrame";
        private Frame _frameNavigation;
        public NavigationService NavigationService { get; private set; }
        static RaNavigationWindow()
        {
            DefaultStyleKeyProperty.OverrideMetadata(typeof(RaNavigationWindow), new FrameworkPropertyMetadata(typeof(RaNavigationWindow)));
        }
        public override void OnApplyTemplate()
        {
            base.OnApplyTemplate();
            // The as cast gives null when the template lacks the part or the part isn't a Frame;
            // then no handler is attached and NavigationService stays null.
            _frameNavigation = GetTemplateChild(PartNavWinFrame) as Frame;

            if (_frameNavigation != null)
            {
                _frameNavigation.Navigated += _frameNavigation_Navigated;
                NavigationService = _frameNavigation.NavigationService;
            }
        }

        private void _frameNavigation_Navigated(object sender, NavigationEventArgs e)
        {
            Content = e.Content;
        }
    }
}
