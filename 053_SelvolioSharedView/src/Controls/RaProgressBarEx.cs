/*
 * Progress control that drives its own value from a BackgroundWorker. Start runs a worker loop
 * that steps from Minimum to Maximum over about LoopingTime milliseconds, reporting each step as a
 * percentage that the ProgressChanged handler turns back into ProgressBarValue on the thread that
 * started the worker. LoopingMode picks one pass (Once), repeating passes (Infinite) or no loop
 * (Manual). A ManualResetEvent lets Pause hold the loop between steps, while Cancel sets a flag
 * and requests cancellation to end it; setting IsRunning true or false routes through these calls.
 */
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Threading;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Markup;
using System.Windows.Media;
using Selvolio.Shared.View.Types;

namespace Selvolio.Shared.View.Controls
{
    [ContentProperty("Children")] // XAML support for Children
    [TemplatePart(Name = PartProgressBar, Type = typeof(ProgressBar))]
    [TemplatePart(Name = PartProgressText, Type = typeof(RaTextBlock))]
    public class RaProgressBarEx : Control, IAddChild
    {
        public event EventHandler SomethingHappened;
        
        /// <summary>
        /// Duration in milliseconds of one pass over the range; Start copies LoopingTime here so
        /// the worker thread reads a plain field rather than a dependency property.
        /// </summary>
        private int _leapMilliseconds = 1000;
        /// <summary>
        /// Current pause state that Pause flips; Start clears it before launching a new run.
        /// </summary>
        private bool _doPause;
        /// <summary>
        /// Ends the worker's outer loop: Start sets it true for Once so the loop makes a single
        /// pass, and Cancel sets it true to stop an Infinite run.
        /// </summary>
        private bool _cancelled;
        private CancellationToken _token;
        private CancellationTokenSource _tokenSource;
        private BackgroundWorker _worker;
        private const string PartProgressBar = "PART_ProgressBar";
        private const string PartProgressText = "PART_ProgressText";
        /// <summary>
        /// Starts signalled so the worker runs freely; Pause resets it to block the loop at its
        /// next WaitOne and sets it again to resume.
        /// </summary>
        private ManualResetEvent _locker = new ManualResetEvent(true);
        private static TextBlock _textBlock;
        private static bool _isRunning;
        public static readonly DependencyProperty MinimumProperty;
        public static readonly DependencyProperty MaximumProperty;
        public static readonly DependencyProperty ProgressBarValueProperty;
        public static readonly DependencyProperty ProgressBarTextForegroundProperty;
        public static readonly DependencyProperty ProgressBarForegroundProperty;
        public static readonly DependencyProperty ProgressBarTextProperty;
        public static readonly DependencyProperty ProgressBarTextVisibilityProperty;
        public static readonly DependencyProperty LoopingModeProperty;
        public static readonly DependencyProperty LoopingTimeProperty;
        public static readonly DependencyProperty IsRunningProperty;

        // internal list of child items
        private UIElementCollection _internalChildren;
        public static readonly DependencyProperty ContentProperty;
        private ProgressBar _progressBar;
        /// <summary>
        /// Static, so every instance shares it and it holds the LoopingMode read by the last
        /// instance whose template was applied; turning IsRunning off restores this value.
        /// </summary>
        private static LoopMode _originalLoopMode = LoopMode.Manual;

        #region Constructor
        public RaProgressBarEx()
        {
            // Cancel relies on cancellation support, and every progress handler relies on progress
            // reporting being enabled.
            _worker = new BackgroundWorker
            {
                WorkerSupportsCancellation = true,
                WorkerReportsProgress = true
            };
            InitHandler();
        }

        private double _newValue;
        private DoWorkEventHandler _doWorkHandler;
        private ProgressChangedEventHandler _progressHandler;
        private RunWorkerCompletedEventHandler _runWorkerCompletedHandler;
        /// <summary>
        /// Wires handlers for Manual mode: the DoWork handler turns _newValue into a percentage of
        /// the range and reports it, and the ProgressChanged handler maps that percentage back into
        /// ProgressBarValue. Nothing is wired unless LoopingMode is Manual.
        /// </summary>
        private void InitHandler()
        {
            if (LoopingMode != LoopMode.Manual)
            {
                return;
            }


            _doWorkHandler = delegate (object sender, DoWorkEventArgs args)
            {
                // Removing the handler as the work starts keeps it from running again on the
                // worker's next RunWorkerAsync.
                _worker.DoWork -= _doWorkHandler;

                var pRange = Maximum - Minimum + 1;
                var pStepTime = Convert.ToInt32(_leapMilliseconds / pRange);
                // Example with Minimum 0, Maximum 200 and _newValue 50: 5000 / 200 gives 25
                // percent.
                var change = Convert.ToInt32((_newValue * 100) / (Maximum - Minimum));
                if (_worker is { WorkerReportsProgress: true })
                {
                    _worker.ReportProgress(change);
                }
            };
            _worker.DoWork += _doWorkHandler;

            _progressHandler += delegate (object sender, ProgressChangedEventArgs args)
            {
                // BackgroundWorker raises this on the context that called RunWorkerAsync, which
                // lets it set the dependency property; 25 percent of a 0..200 range gives back 50.
                ProgressBarValue = (Convert.ToDouble(args.ProgressPercentage) / 100) * (Maximum - Minimum);
            };
            _worker.ProgressChanged += _progressHandler;

            _worker.RunWorkerCompleted += delegate (object sender, RunWorkerCompletedEventArgs args)
            {
                _worker.RunWorkerCompleted -= _runWorkerCompletedHandler;
            };
            _worker.RunWorkerCompleted += _runWorkerCompletedHandler;
        }
        #endregion
        #region Properties
        public double Minimum
        {
            get => (double)GetValue(MinimumProperty);
            set => SetValue(MinimumProperty, value);
        }

        public double Maximum
        {
            get => (double)GetValue(MaximumProperty);
            set => SetValue(MaximumProperty, value);
        }

        public double ProgressBarValue
        {
            get => (double)GetValue(ProgressBarValueProperty);
            set => SetProgressBarValue(value);
        }
        private void SetProgressBarValue(double value)
        {
            SetValue(ProgressBarValueProperty, value);
        }

        public Brush ProgressBarTextForeground
        {
            get => (Brush)GetValue(ProgressBarTextForegroundProperty);
            set => SetValue(ProgressBarTextForegroundProperty, value);
        }

        public Brush ProgressBarForeground
        {
            get => (Brush)GetValue(ProgressBarForegroundProperty);
            set => SetValue(ProgressBarForegroundProperty, value);
        }
        /// <summary>
        /// Default fill for the bar: a horizontal gradient, since both points share y = 1, whose
        /// last stop has alpha 0 so the fill fades out toward its right end.
        /// </summary>
        private static Brush GetLinearGradientBrush()
        {
            var linearGradientBrush = new LinearGradientBrush
            {
                StartPoint = new Point(0, 1),
                EndPoint = new Point(1, 1),
                GradientStops =
                {
                    new GradientStop(Color.FromArgb(255, 107, 176, 167), 0.0),
                    new GradientStop(Color.FromArgb(255, 160, 205, 200), 0.6777),
                    new GradientStop(Color.FromArgb(000, 209, 231, 228), 1.0)
                }
            };
            return linearGradientBrush;
        }

        public string ProgressBarText
        {
            get => (string)GetValue(ProgressBarTextProperty);
            set => SetValue(ProgressBarTextProperty, value);
        }

        public Visibility ProgressBarTextVisibility
        {
            get => (Visibility)GetValue(ProgressBarTextVisibilityProperty);
            set => SetValue(ProgressBarTextVisibilityProperty, value);
        }

        public LoopMode LoopingMode
        {
            get => (LoopMode)GetValue(LoopingModeProperty);
            set => SetValue(LoopingModeProperty, value);
        }

        public int LoopingTime
        {
            get => (int)GetValue(LoopingTimeProperty);
            set => SetValue(LoopingTimeProperty, value);
        }

        public bool IsRunning
        {
            get => (bool)GetValue(IsRunningProperty);
            set => SetValue(IsRunningProperty, value);
        }

        public UIElementCollection Children => _internalChildren;

        static RaProgressBarEx()
        {
            _isRunning = false;

            MinimumProperty = DependencyProperty.Register("Minimum", typeof(double), typeof(RaProgressBarEx),
                new PropertyMetadata((double)0));
            MaximumProperty = DependencyProperty.Register("Maximum", typeof(double), typeof(RaProgressBarEx),
                new PropertyMetadata((double)100));
            ProgressBarValueProperty = DependencyProperty.Register("ProgressBarValue", typeof(double),
                typeof(RaProgressBarEx), new PropertyMetadata((double)0));
            ProgressBarTextForegroundProperty = DependencyProperty.Register("ProgressBarTextForeground",
                typeof(Brush), typeof(RaProgressBarEx),
                new PropertyMetadata(new SolidColorBrush(Color.FromRgb(49, 49, 49))));
            ProgressBarForegroundProperty = DependencyProperty.Register("ProgressBarForeground",
                typeof(Brush), typeof(RaProgressBarEx), new PropertyMetadata(GetLinearGradientBrush()));
            ProgressBarTextProperty = DependencyProperty.Register("ProgressBarText", typeof(string),
                typeof(RaProgressBarEx), new PropertyMetadata(string.Empty));
            ProgressBarTextVisibilityProperty = DependencyProperty.Register("ProgressBarTextVisibility",
                typeof(Visibility),
                typeof(RaProgressBarEx), new PropertyMetadata(Visibility.Visible, (o, e) =>
                {
                }));
            LoopingModeProperty = DependencyProperty.Register("LoopingMode", typeof(LoopMode), typeof(RaProgressBarEx),
                new PropertyMetadata(LoopMode.Once));
            LoopingTimeProperty = DependencyProperty.Register("LoopingTime", typeof(int), typeof(RaProgressBarEx),
                new PropertyMetadata(1000));
            IsRunningProperty = DependencyProperty.Register("IsRunning", typeof(bool), typeof(RaProgressBarEx),
                new PropertyMetadata(false, (o, e) =>
                {
                    var raProgressBar = (RaProgressBarEx)o;
                    // Turning on forces Infinite mode. Pause does nothing while the worker is
                    // idle, so Start then launches a fresh loop; if a loop is already running,
                    // Pause and the busy branch of Start each flip the pause state once, leaving
                    // it as it was.
                    if ((bool)e.NewValue)
                    {
                        _isRunning = true;
                        raProgressBar.LoopingMode = LoopMode.Infinite;
                        raProgressBar.Pause();
                        raProgressBar.Start();
                    }
                    else
                    {
                        // Turning off stops the loop and puts back the mode saved in
                        // _originalLoopMode.
                        _isRunning = false;
                        raProgressBar.Cancel();
                        raProgressBar.LoopingMode = _originalLoopMode;
                    }
                }));
            ContentProperty = DependencyProperty.Register("Content", typeof(object), typeof(RaProgressBarEx),
                new PropertyMetadata(null));

            DefaultStyleKeyProperty.OverrideMetadata(typeof(RaProgressBarEx), new FrameworkPropertyMetadata(typeof(RaProgressBarEx)));
        }
        #endregion
        public override void OnApplyTemplate()
        {
            base.OnApplyTemplate();

            // Records the configured mode so IsRunning can switch to Infinite and later restore
            // it.
            _originalLoopMode = LoopingMode;
            // Direct casts throw InvalidCastException if a template part has another type; a
            // missing part just leaves the field null.
            _progressBar = (ProgressBar)GetTemplateChild(PartProgressBar);
            _textBlock = (RaTextBlock)GetTemplateChild(PartProgressText);
        }
        /// <summary>
        /// Stores the target for the Manual DoWork handler before starting the worker;
        /// RunWorkerAsync throws InvalidOperationException if the worker is still busy.
        /// </summary>
        private void DoWork(double value)
        {
            _newValue = value;
            _worker.RunWorkerAsync(value);
        }

        internal void Start()
        {
            // After the assertion reports the misuse, the early return below keeps Manual from
            // starting a loop.
            Trace.Assert(LoopingMode != LoopMode.Manual, "The Start function of the ProgressBar was called although the LoopingMode was set to 'Manual'.\n" +
                    "Remember to set the value of the ProgressBar programmatically if the LoopingMode was not set to 'Once' or 'Infinite'!");
            if (LoopingMode == LoopMode.Manual)
            {
                return;
            }

            // Bounds are copied on the UI thread because the worker thread can't read dependency
            // properties, and the progress handler keeps using these same copies.
            var pMinimum = Minimum;
            var pMaximum = Maximum;

            if (_worker == null)
            {
                return;
            }

            // A second Start while a loop runs only toggles pause, so Start doubles as pause and
            // resume.
            if (_worker.IsBusy)
            {
                Pause();
                return;
            }

            // Once ends after one pass; Infinite leaves _cancelled false so the outer loop repeats
            // until Cancel sets it.
            _cancelled = LoopingMode == LoopMode.Once;
            _leapMilliseconds = LoopingTime;
            _doPause = false;


            DoWorkEventHandler doWorkHandler = null;
            doWorkHandler = delegate (object sender, DoWorkEventArgs args)
                {
                    _worker.DoWork -= doWorkHandler;

                    var pRange = pMaximum - pMinimum + 1;
                    // With the defaults 0..100 and LoopingTime 1000 the range is 101 steps, and
                    // 1000 / 101 rounds to 10 ms, so one pass takes about 1010 ms.
                    var pStepTime = Convert.ToInt32(_leapMilliseconds / pRange);
                    do
                    {
                        for (double pCounter = pMinimum; pCounter <= pMaximum; pCounter++)
                        {
                            // Blocks here while paused; Cancel sets the event first so a paused
                            // loop can wake and see the cancellation.
                            _locker.WaitOne();
                            if (_worker.CancellationPending)
                            {
                                // Marks the result as cancelled and leaves the inner loop; the
                                // outer loop then stops because Cancel set _cancelled before
                                // requesting cancellation.
                                args.Cancel = true;
                                break;
                            }
                            // With 0..100, step 50 reports 50 percent and step 100 reports 100.
                            var change = Convert.ToInt32((pCounter * 100) / (pMaximum - pMinimum));
                            if (_worker is { WorkerReportsProgress: true })
                            {
                                _worker.ReportProgress(change);
                            }

                            Thread.Sleep(pStepTime);
                        }
                    } while (!_cancelled);
                };
            _worker.DoWork += doWorkHandler;



            ProgressChangedEventHandler c = null;
            c = delegate (object sender, ProgressChangedEventArgs args)
                {
                    // Uses the captured bounds, so the value follows the range as it was when
                    // Start was called.
                    ProgressBarValue = (Convert.ToDouble(args.ProgressPercentage) / 100) * (pMaximum - pMinimum);
                };
            _worker.ProgressChanged += c;

            RunWorkerCompletedEventHandler runWorkerCompletedHandler = null;
            runWorkerCompletedHandler += delegate (object sender, RunWorkerCompletedEventArgs args)
            {
                _worker.RunWorkerCompleted -= runWorkerCompletedHandler;
            };
            _worker.RunWorkerCompleted += runWorkerCompletedHandler;

            // Runs the loop on a thread-pool thread; progress events come back through the
            // synchronization context current at this call.
            _worker.RunWorkerAsync();
        }
        internal void Cancel()
        {
            if (_worker == null)
            {
                return;
            }

            // Reporting zero resets the bar, and setting the event releases a paused worker so it
            // can reach the cancellation check instead of blocking forever.
            if (_worker.WorkerReportsProgress && _worker.IsBusy)
            {
                _worker.ReportProgress(0);
                _locker.Set();
            }

            if (_worker.WorkerSupportsCancellation)
            {
                // _cancelled is set before CancelAsync so that, once the inner loop breaks on
                // CancellationPending, the outer loop ends as well.
                _cancelled = true;
                _worker.CancelAsync();
            }
        }
        internal void Pause()
        {
            // Pausing applies only while a loop runs; when idle the call leaves _doPause
            // unchanged.
            if (!_worker.IsBusy)
            {
                return;
            }
            // Each call flips the state: the first blocks the worker at its next step, the second
            // lets it continue.
            _doPause = !_doPause;

            if (_doPause)
            {
                _locker.Reset();
            }
            else
            {
                _locker.Set();
            }
        }

        /// <summary>
        /// Clamps the value into Minimum..Maximum, then adds a DoWork handler that reports it as a
        /// percentage the next time the worker runs; it doesn't start the worker. With 0..100, 150
        /// is clamped to 100 and reported as 100 percent.
        /// </summary>
        private void ReportProgress(double value)
        {
            if (value < Minimum)
            {
                value = Minimum;
            }
            if (value > Maximum)
            {
                value = Maximum;
            }

            var newValue = value;
            _worker.DoWork += delegate(object sender, DoWorkEventArgs args)
            {
                var change = Convert.ToInt32((newValue * 100) / (Maximum - Minimum));
                if (_worker is { WorkerReportsProgress: true })
                {
                    _worker.ReportProgress(change);
                }
            };
        }
        /// <summary>
        /// XAML children arrive here through IAddChild; values that aren't UIElements are ignored
        /// without error.
        /// </summary>
        public void AddChild(object value)
        {
            var uiElement = value as UIElement;
            if (uiElement != null)
            {
                Children.Add(uiElement);
            }
        }

        /// <summary>
        /// Plain text isn't accepted as child content.
        /// </summary>
        public void AddText(string text)
        {
            throw new NotSupportedException();
        }

        public object Content
        {
            get => GetValue(ContentProperty);
            set => SetValue(ContentProperty, value);
        }
    }
}
