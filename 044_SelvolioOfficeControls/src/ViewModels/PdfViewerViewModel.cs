/*
 * Exposes commands that drive a PreviewControl passed as the command parameter: each of the eight
 * commands runs an async lambda that hands one control method (page navigation, zoom or rotation)
 * to DispatcherHelper.RunAsync, so the control is only touched on the UI dispatcher. The
 * constructor creates the commands and then initializes DispatcherHelper, which must happen before
 * any command runs. ZoomFactor is a separate bindable value with change notification.
 */
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using GalaSoft.MvvmLight.Threading;
using Selvolio.Shared.View.Controls;
using System.Threading.Tasks;
using System.Windows.Input;

namespace Selvolio.Office.Controls.ViewModels
{

    public class PdfViewerViewModel : ViewModelBase
    {
        #region Commands
        /// <summary>
        /// Each navigation, zoom and rotation command expects the target PreviewControl as its
        /// CommandParameter and is assigned once in InitCommands.
        /// </summary>
        public ICommand NavFirstCommand { get; private set; }
        public ICommand NavLeftCommand { get; private set; }
        public ICommand NavRightCommand { get; private set; }
        public ICommand NavLastCommand { get; private set; }
        public ICommand IncreaseZoomCommand { get; private set; }
        public ICommand DecreaseZoomCommand { get; private set; }
        public ICommand RotateClockwiseCommand { get; private set; }
        public ICommand RotateCounterClockwiseCommand { get; private set; }
        #endregion
        #region Properties

        private double zoomFactor;
        public double ZoomFactor
        {
            get { return zoomFactor; }
            // PropertyChanged is raised on every set, even when the value is unchanged, so
            // bindings always refresh ZoomFactor.
            set { zoomFactor = value; RaisePropertyChanged(() => ZoomFactor); }
        }
        #endregion


        /// <summary>
        /// Every lambda becomes an Action&lt;PreviewControl&gt;; ConfigureAwait(false) only affects
        /// the empty remainder after the await, because RunAsync already marshals the control call
        /// itself.
        /// </summary>
        private void InitCommands()
        {
            // Änderung des Zoomfaktors
            IncreaseZoomCommand = new RelayCommand<PreviewControl>(async (d) => await IncreaseZoomAsync(d).ConfigureAwait(false));
            DecreaseZoomCommand = new RelayCommand<PreviewControl>(async (d) => await DecreaseZoomAsync(d).ConfigureAwait(false));
            // Seitennavigation
            NavFirstCommand = new RelayCommand<PreviewControl>(async (d) => await NavFirstAsync(d).ConfigureAwait(false));
            NavLeftCommand = new RelayCommand<PreviewControl>(async (d) => await NavLeftAsync(d).ConfigureAwait(false));
            NavRightCommand = new RelayCommand<PreviewControl>(async (d) => await NavRightAsync(d).ConfigureAwait(false));
            NavLastCommand = new RelayCommand<PreviewControl>(async (d) => await NavLastAsync(d).ConfigureAwait(false));

            RotateClockwiseCommand = new RelayCommand<PreviewControl>(async (d) => await RotateClockwiseAsync(d).ConfigureAwait(false));
            RotateCounterClockwiseCommand = new RelayCommand<PreviewControl>(async (d) => await RotateCounterClockwiseAsync(d).ConfigureAwait(false));
        }

        public PdfViewerViewModel()
        {
            InitCommands();

            // DispatcherHelper captures the dispatcher of the calling thread, so the view model
            // must be constructed on the UI thread for RunAsync to reach the control.
            DispatcherHelper.Initialize();
        }

        private async Task NavFirstAsync(PreviewControl previewControl)
        {
            // The method group binds to previewControl, so the parameter must not be null;
            // awaiting the returned operation completes once the page change has run on the
            // dispatcher.
            await DispatcherHelper.RunAsync(previewControl.GoToFirstPage);
        }

        private async Task NavLeftAsync(PreviewControl previewControl)
        {
            await DispatcherHelper.RunAsync(previewControl.GoToPreviousPage);
        }

        private async Task NavRightAsync(PreviewControl previewControl)
        {
            await DispatcherHelper.RunAsync(previewControl.GoToNextPage);
        }

        private async Task NavLastAsync(PreviewControl previewControl)
        {
            await DispatcherHelper.RunAsync(previewControl.GoToLastPage);
        }

        private async Task IncreaseZoomAsync(PreviewControl previewControl)
        {
            await DispatcherHelper.RunAsync(previewControl.ZoomIn);
        }

        private async Task DecreaseZoomAsync(PreviewControl previewControl)
        {
            await DispatcherHelper.RunAsync(previewControl.ZoomOut);
        }

        private async Task RotateClockwiseAsync(PreviewControl previewControl)
        {
            await DispatcherHelper.RunAsync(previewControl.RotateClockwise);
        }

        private async Task RotateCounterClockwiseAsync(PreviewControl previewControl)
        {
            await DispatcherHelper.RunAsync(previewControl.RotateCounterClockwise);
        }

    }
}
