/*
 * Hosts a PDFNet viewer inside a templated WPF control and exposes its navigation, zoom, rotation,
 * presentation and link or context-menu settings as dependency properties and relay commands. When
 * the template is applied, the control builds an AnimationView over three document slots, each
 * rendered by a PdfViewUserControl. A new file goes into the slot after the selected one, and
 * mouse or stylus swipes on the content host ask listeners for the next or previous file. The
 * active viewer is resolved lazily by PdfControl, which also wires its events and copies in
 * property values that were set before it existed. OpenPdf decides what the host shows: the
 * viewer, a password prompt, a decryption-failed view or an invalid-document view;
 * ShowEmptyDocument shows the empty view. After each state change, UpdateValidActions copies the
 * commands' CanExecute results into the Can* properties for binding.
 */
using pdftron;
using pdftron.PDF;
using pdftron.PDF.Tools;

using Selvolio.Shared.View.Controller;
using Selvolio.Shared.View.Controls.Enums;
using Selvolio.Shared.View.Controls.EventArgs;
using Selvolio.Shared.ViewModel.Commands;

using galvolin.common.ramain;

using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.Drawing.Printing;
using System.IO;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Input;
using System.Windows.Media;

namespace Selvolio.Shared.View.Controls
{
    /// <summary>
    /// The template must contain a ContentControl named PART_ContentHost. Without it
    /// OnApplyTemplate returns early, so no AnimationView is built, no viewer is ever resolved and
    /// swipe input is never wired.
    /// </summary>
    [Description("Contoso Pdf Viewer (using PDFTron libraries). Allows Microsoft Surface Pen interaction!")]
    [TemplatePart(Name = "PART_ContentHost", Type = typeof(ContentControl))]
    public class PreviewControl : Control
    {
        /// <summary>
        /// Start point of each stylus contact, keyed by StylusDevice.Id. It is filled on StylusDown
        /// and consumed on StylusUp; two or more entries at StylusUp mean a multi-contact gesture,
        /// which clears the map instead of counting as a swipe.
        /// </summary>
        private readonly Dictionary<int, StylusPoint> _stylusStartPoints = new Dictionary<int, StylusPoint>();
        /// <summary>
        /// Start of the current left-button mouse press. DefaultInteractionStartPoint means no
        /// press is pending, so a MouseUp without a matching MouseDown does nothing.
        /// </summary>
        private Point _startPoint = DefaultInteractionStartPoint;
        /// <summary>
        /// Swipes count only when the current tool is none or pan, so dragging with any other tool
        /// never switches documents.
        /// </summary>
        private readonly List<ToolManager.ToolType> _allowedToolTypesForSwipe = new List<ToolManager.ToolType>()
                                                                                {
                                                                                    ToolManager.ToolType.e_none,
                                                                                    ToolManager.ToolType.e_pan,
                                                                                };
        /// <summary>
        /// Swipes are also ignored unless the viewer shows an image or a PDF, for example not while
        /// it shows a password request or a decryption failure.
        /// </summary>
        private readonly List<PdfViewUserControl.ViewMode> _allowedViewModesForSwipe = new List<PdfViewUserControl.ViewMode>()
                                                                                {
                                                                                    PdfViewUserControl.ViewMode.Image,
                                                                                    PdfViewUserControl.ViewMode.Pdf,
                                                                                };
        /// <summary>
        /// Minimum horizontal travel for a swipe, in device-independent pixels: |deltaX| must be
        /// strictly greater than 100.
        /// </summary>
        private const double SwipeDeltaX = 100;
        /// <summary>
        /// Maximum vertical travel: |deltaY| must stay strictly below 50, so a mostly vertical drag
        /// is not a swipe. A drag of (-150, 20) qualifies; (-150, 60) and (-90, 10) do not.
        /// </summary>
        private const double SwipeDeltaY = 50;

        #region Events

        /// <summary>
        /// Forwarded from the active PdfViewUserControl by OnSaveModifiedDocument, with this
        /// control as sender.
        /// </summary>
        public event EventHandler<SaveModifiedDocumentEventArgs> SaveModifiedDocument;

        /// <summary>
        /// Raised from OnSetDoc with the PDFViewWPF instance that received a document.
        /// </summary>
        public event PDFViewWPF.OnSetdocHandler SetDoc;

        /// <summary>
        /// Raised last in OnCurrentZoomChanged, after the zoom has been pushed to every slot and
        /// ZoomFactor updated.
        /// </summary>
        public event PDFViewWPF.CurrentZoomChangedHandler CurrentZoomChanged;

        /// <summary>
        /// Raised by ShowNextDocumentCommand with an empty DocumentEventArgs. A handler supplies
        /// the file in FileName or sets Cancel; an empty FileName leaves the current document in
        /// place.
        /// </summary>
        public event EventHandler<DocumentEventArgs> RequestNextDocumentToShow;

        /// <summary>
        /// Counterpart of RequestNextDocumentToShow, raised by ShowPreviousDocumentCommand and
        /// handled the same way.
        /// </summary>
        public event EventHandler<DocumentEventArgs> RequestPreviousDocumentToShow;

        /// <summary>
        /// Forwarded from the active viewer's RequestPassword event through OnRequestPassword.
        /// </summary>
        public event EventHandler<PasswordEventArgs> RequestPassword;

        /// <summary>
        /// Raised by RemoveSecurity once the unsecured file has been saved. It is also raised, with
        /// the error flag set, when removal threw.
        /// </summary>
        public event EventHandler<DocumentEventArgs> PasswordRemovedAndFileSaved;

        /// <summary>
        /// Raised through the dispatcher each time the read-only Bookmarks property changes,
        /// carrying the old and new lists.
        /// </summary>
        public event RoutedPropertyChangedEventHandler<IEnumerable<Bookmark>> BookmarksChanged;

        /// <summary>
        /// Forwarded from the active viewer's ReceiptStampChanged event.
        /// </summary>
        public event EventHandler<ReceiptStampEventArgs> ReceiptStampChanged;
        #endregion

        #region Properties

        #region AllowRotation

        /// <summary>
        ///   Identifies the <see cref = "AllowRotation" /> dependency property.
        /// </summary>
        public static readonly DependencyProperty AllowRotationProperty = DependencyProperty.Register("AllowRotation", typeof(bool), typeof(PreviewControl), new PropertyMetadata(true, OnAllowRotationPropertyChanged));

        /// <summary>
        /// Gets or sets the value of <see cref="AllowRotation"/>.
        /// </summary>
        public bool AllowRotation
        {
            get { return (bool)GetValue(AllowRotationProperty); }
            set { SetValue(AllowRotationProperty, value); }
        }

        /// <summary>
        /// The rotate commands' CanExecute reads AllowRotation, so every change re-evaluates all
        /// Can* properties.
        /// </summary>
        [SuppressMessage("Microsoft.Performance", "CA1801:ReviewUnusedParameters")]
        private static void OnAllowRotationPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var instance = d as PreviewControl;
            if (instance == null)
            {
                return;
            }

            instance.UpdateValidActions();
        }
        #endregion

        #region Bookmarks

        /// <summary>
        /// Outside code can only read this property; the key lets this class and subclasses set it
        /// through the protected setter. The default is an empty array rather than null, so
        /// consumers can enumerate it before any document loads.
        /// </summary>
        private static readonly DependencyPropertyKey BookmarksPropertyKey = DependencyProperty.RegisterReadOnly("Bookmarks", typeof(IEnumerable<Bookmark>), typeof(PreviewControl), new PropertyMetadata(Array.Empty<Bookmark>(), BookmarksPropertyChanged));

        /// <summary>
        ///   Identifies the <see cref = "Bookmarks" /> dependency property.
        /// </summary>
        public static readonly DependencyProperty BookmarksProperty = BookmarksPropertyKey.DependencyProperty;

        /// <summary>
        /// Posts OnBookmarksChanged to the dispatcher with BeginInvoke, passing the old and new
        /// values captured now. Handlers therefore run after the current property change finishes,
        /// not inside it.
        /// </summary>
        private static void BookmarksPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var instance = d as PreviewControl;

            if (instance == null)
            {
                return;
            }

            instance.Dispatcher.BeginInvoke(new Action<IEnumerable<Bookmark>, IEnumerable<Bookmark>>((oldValue, newValue) =>
                                                                                                     {
                                                                                                         instance.OnBookmarksChanged(oldValue, newValue);
                                                                                                     }), e.OldValue, e.NewValue);
        }

        /// <summary>
        /// Gets the value of <see cref="Bookmarks"/>.
        /// </summary>
        public IEnumerable<Bookmark> Bookmarks
        {
            get { return (IEnumerable<Bookmark>)GetValue(BookmarksProperty); }
            protected set { SetValue(BookmarksPropertyKey, value); }
        }

        #endregion

        #region SwipeDirection

        /// <summary>
        /// Direction of the next document change: ShowNextDocument sets Left and
        /// ShowPreviousDocument sets Right, and the value is bound into
        /// AnimationView.SwipeDirection. With None, ShowDocument only sets CurrentDocument.
        /// </summary>
        public static readonly DependencyProperty SwipeDirectionProperty = DependencyProperty.Register("SwipeDirection", typeof(PreviewSwipeDirections), typeof(PreviewControl), new PropertyMetadata(PreviewSwipeDirections.None));

        public PreviewSwipeDirections SwipeDirection
        {
            get { return (PreviewSwipeDirections)GetValue(SwipeDirectionProperty); }
            set { SetValue(SwipeDirectionProperty, value); }
        }
        #endregion

        #region CurrentDocument

        /// <summary>
        /// Path of the file to show. A non-empty path is opened, and an empty or null path shows
        /// the empty-document view.
        /// </summary>
        public static readonly DependencyProperty CurrentDocumentProperty = DependencyProperty.Register("CurrentDocument", typeof(string), typeof(PreviewControl), new PropertyMetadata(string.Empty, OnCurrentDocumentPropertyChanged));

        public string CurrentDocument
        {
            get { return (string)GetValue(CurrentDocumentProperty); }
            set { SetValue(CurrentDocumentProperty, value); }
        }

        /// <summary>
        /// Runs the body synchronously through Dispatcher.Invoke, so the file is opened or cleared
        /// before the setter returns.
        /// </summary>
        private static void OnCurrentDocumentPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var control = d as PreviewControl;

            if (control == null)
            {
                return;
            }

            control.Dispatcher.Invoke(() =>
                                      {
                                          var value = e.NewValue as string;

                                          if (string.IsNullOrEmpty(value) == false)
                                          {
                                              // Slot after the selected one, wrapping around:
                                              // SelectedIndex 0 gives 1, 1 gives 2 and 2 gives (2
                                              // + 1) % 3 = 0. _parentControl exists only once the
                                              // template has been applied.
                                              var index = (control._parentControl.SelectedIndex + 1) % control.Documents.Count;

                                              control.Documents[index] = value;
                                              // OpenPdf(string) uses PdfControl, the viewer
                                              // resolved and cached on first access, not the
                                              // control rendered for slot index.
                                              control.OpenPdf(value);
                                          }
                                          else
                                          {
                                              // Empty or null path: closes the viewer's file and
                                              // shows EmptyDocumentTemplate, if one is set.
                                              control.ShowEmptyDocument();
                                          }
                                      });
        }

        #region Documents
        /// <summary>
        /// Finds a path among the slots with a case-insensitive ordinal comparison; the first
        /// matching slot wins. Returns -1 when the list is null, the path is null or empty, or no
        /// slot matches.
        /// </summary>
        protected int GetDocumentIndex(string item)
        {
            if (Documents == null || string.IsNullOrEmpty(item))
            {
                return -1;
            }

            for (var i = 0; i < Documents.Count; ++i)
            {
                if (Documents.ElementAt(i).Equals(item, StringComparison.OrdinalIgnoreCase))
                {
                    return i;
                }
            }

            return -1;
        }
        #endregion

        #endregion

        #region ViewMode

        #region PageViewMode

        /// <summary>
        /// Defaults to FitWidth. UpdatePageViewMode turns each change into a viewer command, and
        /// OpenPdf re-applies the value to every document it opens.
        /// </summary>
        public static readonly DependencyProperty PageViewModeProperty = DependencyProperty.Register("PageViewMode", typeof(PdfPageViewMode), typeof(PreviewControl), new PropertyMetadata(PdfPageViewMode.FitWidth, OnPageViewModeChanged));

        public PdfPageViewMode PageViewMode
        {
            get { return (PdfPageViewMode)GetValue(PageViewModeProperty); }
            set { SetValue(PageViewModeProperty, value); }
        }

        private static void OnPageViewModeChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var instance = d as PreviewControl;

            if (instance == null)
            {
                return;
            }

            var value = (PdfPageViewMode)e.NewValue;

            UpdatePageViewMode(instance, value);
        }

        /// <summary>
        /// Does nothing until a viewer exists; the value still takes effect later because OpenPdf
        /// passes it to SetPageViewMode. Empty and unlisted values leave the viewer's mode
        /// untouched.
        /// </summary>
        private static void UpdatePageViewMode(PreviewControl control, PdfPageViewMode value)
        {
            if (control.PdfControl == null)
            {
                return;
            }

            switch (value)
            {
                case PdfPageViewMode.Empty:
                {
                    break;
                }
                case PdfPageViewMode.FitHeight:
                {
                    control.ViewModeFitHeightCommand.Execute(null);
                    break;
                }
                case PdfPageViewMode.FitPage:
                {
                    control.ViewModeFitPageCommand.Execute(null);
                    break;
                }
                case PdfPageViewMode.FitWidth:
                {
                    control.ViewModeFitWidthCommand.Execute(null);
                    break;
                }
                case PdfPageViewMode.Zoom:
                {
                    control.ViewModeZoomCommand.Execute(null);
                    break;
                }
                default:
                {
                    break;
                }
            }
        }
        #endregion

        #region PagePresentationMode

        /// <summary>
        /// Defaults to facing-continuous. Each change runs the matching PresentationMode*Command on
        /// the active viewer, and unlisted values are ignored; OpenPdf does not re-apply this
        /// value.
        /// </summary>
        public static readonly DependencyProperty PagePresentationModeProperty = DependencyProperty.Register("PagePresentationMode", typeof(PDFViewWPF.PagePresentationMode), typeof(PreviewControl), new PropertyMetadata(PDFViewWPF.PagePresentationMode.e_facing_continuous, OnPagePresentationModeChanged));

        public PDFViewWPF.PagePresentationMode PagePresentationMode
        {
            get { return (PDFViewWPF.PagePresentationMode)GetValue(PagePresentationModeProperty); }
            set { SetValue(PagePresentationModeProperty, value); }
        }

        private static void OnPagePresentationModeChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var instance = d as PreviewControl;

            if (instance == null)
            {
                return;
            }

            var value = (PDFViewWPF.PagePresentationMode)e.NewValue;

            switch (value)
            {
                case PDFViewWPF.PagePresentationMode.e_single_continuous:
                    instance.PresentationModeSingleContinuousCommand.Execute(null);
                    break;
                case PDFViewWPF.PagePresentationMode.e_facing:
                    instance.PresentationModeFacingCommand.Execute(null);
                    break;
                case PDFViewWPF.PagePresentationMode.e_facing_continuous:
                    instance.PresentationModeFacingContinuousCommand.Execute(null);
                    break;
                case PDFViewWPF.PagePresentationMode.e_facing_cover:
                    instance.PresentationModeFacingCoverCommand.Execute(null);
                    break;
                case PDFViewWPF.PagePresentationMode.e_facing_continuous_cover:
                    instance.PresentationModeFacingCoverContinuousCommand.Execute(null);
                    break;
                case PDFViewWPF.PagePresentationMode.e_single_page:
                    instance.PresentationModeSinglePageCommand.Execute(null);
                    break;
                default:
                    break;
            }
        }
        #endregion

        #endregion

        #region PageBorderVisibility

        /// <summary>
        /// Read by OpenPdf and passed to SetPageBorderVisibility for each document it opens. It has
        /// no change callback, so changing it does not affect a document that is already open.
        /// </summary>
        public static readonly DependencyProperty PageBorderVisibilityProperty = DependencyProperty.Register("PageBorderVisibility", typeof(bool), typeof(PreviewControl), new PropertyMetadata(true));

        public bool PageBorderVisibility
        {
            get { return (bool)GetValue(PageBorderVisibilityProperty); }
            set { SetValue(PageBorderVisibilityProperty, value); }
        }
        #endregion

        #region SuppressContextMenu

        /// <summary>
        /// Pushed to the ToolManager when one exists. Otherwise the change is skipped here, and the
        /// PdfControl getter copies the current value when it first resolves the viewer.
        /// </summary>
        public static readonly DependencyProperty SuppressContextMenuProperty = DependencyProperty.Register("SuppressContextMenu", typeof(bool), typeof(PreviewControl), new PropertyMetadata(false, (o, e) =>
                                                                                                                                                                                           {
                                                                                                                                                                                               var instance = o as PreviewControl;
                                                                                                                                                                                               if ((instance != null) && (instance.ToolManager != null))
                                                                                                                                                                                               {
                                                                                                                                                                                                   instance.ToolManager.SuppressContextMenu = (bool)e.NewValue;
                                                                                                                                                                                               }
                                                                                                                                                                                           }));

        public bool SuppressContextMenu
        {
            get { return (bool)GetValue(SuppressContextMenuProperty); }
            set { SetValue(SuppressContextMenuProperty, value); }
        }
        #endregion

        #region ContextMenuType

        /// <summary>
        /// Same pattern as SuppressContextMenu: applied to an existing ToolManager, or picked up
        /// later by the PdfControl getter.
        /// </summary>
        public static readonly DependencyProperty ContextMenuTypeProperty = DependencyProperty.Register("ContextMenuType", typeof(ToolManager.MenuType), typeof(PreviewControl), new PropertyMetadata(ToolManager.MenuType.Default, (o, e) =>
                                                                                                                                                                                               {
                                                                                                                                                                                                   var instance = o as PreviewControl;
                                                                                                                                                                                                   if ((instance != null) && (instance.ToolManager != null))
                                                                                                                                                                                                   {
                                                                                                                                                                                                       instance.ToolManager.ContextMenuType = (ToolManager.MenuType)e.NewValue;
                                                                                                                                                                                                   }
                                                                                                                                                                                               }));

        public ToolManager.MenuType ContextMenuType
        {
            get { return (ToolManager.MenuType)GetValue(ContextMenuTypeProperty); }
            set { SetValue(ContextMenuTypeProperty, value); }
        }
        #endregion

        #region XFDF
        /// <summary>
        /// Loads the XFDF into the ToolManager and then sets the ToolManager's ReceiptDate again
        /// from tempReceiptDate, so the receipt date is reapplied after every XFDF load. The
        /// PdfControl getter does not copy XFDF, so a value set before a ToolManager exists is not
        /// forwarded.
        /// </summary>
        public static readonly DependencyProperty XFDFProperty = DependencyProperty.Register("XFDF", typeof(string), typeof(PreviewControl), new PropertyMetadata(string.Empty, (o, e) =>
                                                                                                                                                                   {
                                                                                                                                                                       var instance = o as PreviewControl;

                                                                                                                                                                       if (instance == null)
                                                                                                                                                                       {
                                                                                                                                                                           return;
                                                                                                                                                                       }

                                                                                                                                                                       if (instance.ToolManager != null)
                                                                                                                                                                       {
                                                                                                                                                                           instance.ToolManager.XFDF = (string)e.NewValue;
                                                                                                                                                                           instance.ToolManager.ReceiptDate = tempReceiptDate;
                                                                                                                                                                       }
                                                                                                                                                                   }));

        /// <summary>
        /// Static, so every PreviewControl shares it. It holds the ReceiptDate most recently set on
        /// any instance, and the XFDF callback reapplies it.
        /// </summary>
        private static string tempReceiptDate { get; set; }

        public string XFDF
        {
            get { return (string)GetValue(XFDFProperty); }
            set { SetValue(XFDFProperty, value); }
        }
        #endregion

        #region ReceiptDate

        /// <summary>
        /// Stores the new value in tempReceiptDate even when no ToolManager exists yet, so a later
        /// XFDF change can still apply it.
        /// </summary>
        public static readonly DependencyProperty ReceiptDateProperty = DependencyProperty.Register(nameof(ReceiptDate), typeof(string), typeof(PreviewControl), new PropertyMetadata(string.Empty, (o, e) => 
                                                                                                                                                                                                    {
                                                                                                                                                                                                        var instance = o as PreviewControl;
                                                                                                                                                                                                        if ((instance != null) && (instance.ToolManager != null))
                                                                                                                                                                                                        {
                                                                                                                                                                                                            instance.ToolManager.ReceiptDate = (string)e.NewValue;
                                                                                                                                                                                                        }
                                                                                                                                                                                                        tempReceiptDate = (string)e.NewValue;
                                                                                                                                                                                                    }));

        public string ReceiptDate
        {
            get { return (string)GetValue(ReceiptDateProperty); }
            set { SetValue(ReceiptDateProperty, value); }
        }
        #endregion

        #region SuppressLinkExecutionGoto

        /// <summary>
        /// Same pattern: forwarded to an existing ToolManager, or copied when the viewer is first
        /// resolved.
        /// </summary>
        public static readonly DependencyProperty SuppressLinkExecutionGotoProperty = DependencyProperty.Register("SuppressLinkExecutionGoto", typeof(bool), typeof(PreviewControl), new PropertyMetadata(false, (o, e) =>
                                                                                                                                                                                                          {
                                                                                                                                                                                                              var instance = o as PreviewControl;
                                                                                                                                                                                                              if ((instance != null) && (instance.ToolManager != null))
                                                                                                                                                                                                              {
                                                                                                                                                                                                                  instance.ToolManager.SuppressLinkExecutionGoto = (bool)e.NewValue;
                                                                                                                                                                                                              }
                                                                                                                                                                                                          }));

        public bool SuppressLinkExecutionGoto
        {
            get { return (bool)GetValue(SuppressLinkExecutionGotoProperty); }
            set { SetValue(SuppressLinkExecutionGotoProperty, value); }
        }
        #endregion

        #region SuppressLinkExecutionUri

        /// <summary>
        /// Same pattern: forwarded to an existing ToolManager, or copied when the viewer is first
        /// resolved.
        /// </summary>
        public static readonly DependencyProperty SuppressLinkExecutionUriProperty = DependencyProperty.Register("SuppressLinkExecutionUri", typeof(bool), typeof(PreviewControl), new PropertyMetadata(false, (o, e) =>
                                                                                                                                                                                                       {
                                                                                                                                                                                                           var instance = o as PreviewControl;
                                                                                                                                                                                                           if ((instance != null) && (instance.ToolManager != null))
                                                                                                                                                                                                           {
                                                                                                                                                                                                               instance.ToolManager.SuppressLinkExecutionUri = (bool)e.NewValue;
                                                                                                                                                                                                           }
                                                                                                                                                                                                       }));

        public bool SuppressLinkExecutionUri
        {
            get { return (bool)GetValue(SuppressLinkExecutionUriProperty); }
            set { SetValue(SuppressLinkExecutionUriProperty, value); }
        }
        #endregion

        #region EmptyDocumentTemplate

        /// <summary>
        /// Shown by ShowEmptyDocument. Without a template, ShowEmptyDocument returns at once and
        /// leaves the host content unchanged.
        /// </summary>
        public static readonly DependencyProperty EmptyDocumentTemplateProperty = DependencyProperty.Register("EmptyDocumentTemplate", typeof(DataTemplate), typeof(PreviewControl), new PropertyMetadata(null));

        public DataTemplate EmptyDocumentTemplate
        {
            get { return (DataTemplate)GetValue(EmptyDocumentTemplateProperty); }
            set { SetValue(EmptyDocumentTemplateProperty, value); }
        }
        #endregion

        #region EmptyDocumentDataContext

        /// <summary>
        /// ShowEmptyDocument binds the root of the empty template's content to this value by path,
        /// through a FindAncestor binding to this control.
        /// </summary>
        public static readonly DependencyProperty EmptyDocumentDataContextProperty = DependencyProperty.Register("EmptyDocumentDataContext", typeof(object), typeof(PreviewControl), new PropertyMetadata(null));

        public DataTemplate EmptyDocumentDataContext
        {
            get { return (DataTemplate)GetValue(EmptyDocumentDataContextProperty); }
            set { SetValue(EmptyDocumentDataContextProperty, value); }
        }
        #endregion

        #region DecryptingDocumentFailedTemplate

        /// <summary>
        /// Shown by OpenPdf when the viewer reports DecryptionFailed and
        /// IsRetryDecryptingDocumentEnabled is false.
        /// </summary>
        public static readonly DependencyProperty DecryptingDocumentFailedTemplateProperty = DependencyProperty.Register("DecryptingDocumentFailedTemplate", typeof(DataTemplate), typeof(PreviewControl), new PropertyMetadata(null));

        public DataTemplate DecryptingDocumentFailedTemplate
        {
            get { return (DataTemplate)GetValue(DecryptingDocumentFailedTemplateProperty); }
            set { SetValue(DecryptingDocumentFailedTemplateProperty, value); }
        }

        #region IsDecryptingDocumentFailed

        /// <summary>
        /// Set by OpenPdf from the viewer's mode after every open attempt.
        /// </summary>
        public static readonly DependencyProperty IsDecryptingDocumentFailedProperty = DependencyProperty.Register("IsDecryptingDocumentFailed", typeof(bool), typeof(PreviewControl), new PropertyMetadata(false));

        public bool IsDecryptingDocumentFailed
        {
            get { return (bool)GetValue(IsDecryptingDocumentFailedProperty); }
            protected set { SetValue(IsDecryptingDocumentFailedProperty, value); }
        }
        #endregion

        #region IsRetryDecryptingDocumentEnabled

        /// <summary>
        /// True by default. A decryption failure then shows a message box and reopens the file
        /// without a password instead of showing DecryptingDocumentFailedTemplate.
        /// </summary>
        public static readonly DependencyProperty IsRetryDecryptingDocumentEnabledProperty = DependencyProperty.Register("IsRetryDecryptingDocumentEnabled", typeof(bool), typeof(PreviewControl), new PropertyMetadata(true));

        public bool IsRetryDecryptingDocumentEnabled
        {
            get { return (bool)GetValue(IsRetryDecryptingDocumentEnabledProperty); }
            protected set { SetValue(IsRetryDecryptingDocumentEnabledProperty, value); }
        }
        #endregion

        #endregion

        #region InvalidDocumentTemplate

        /// <summary>
        /// Fallback view for a failed open that is neither a handled password request nor a handled
        /// decryption failure.
        /// </summary>
        public static readonly DependencyProperty InvalidDocumentTemplateProperty = DependencyProperty.Register("InvalidDocumentTemplate", typeof(DataTemplate), typeof(PreviewControl), new PropertyMetadata(null));

        public DataTemplate InvalidDocumentTemplate
        {
            get { return (DataTemplate)GetValue(InvalidDocumentTemplateProperty); }
            set { SetValue(InvalidDocumentTemplateProperty, value); }
        }

        #region IsInvalidDocument

        /// <summary>
        /// OpenPdf sets it to the inverse of the open result. True disables the navigation, zoom
        /// and rotation commands through IsInvalidOrEmptyDocument.
        /// </summary>
        public static readonly DependencyProperty IsInvalidDocumentProperty = DependencyProperty.Register("IsInvalidDocument", typeof(bool), typeof(PreviewControl), new PropertyMetadata(false));

        public bool IsInvalidDocument
        {
            get { return (bool)GetValue(IsInvalidDocumentProperty); }
            protected set { SetValue(IsInvalidDocumentProperty, value); }
        }
        #endregion

        #endregion

        #region RequestingDocumentPasswordTemplate

        /// <summary>
        /// Shown while the viewer asks for a password. Its root element takes this control as
        /// DataContext, so its bindings resolve against this control.
        /// </summary>
        public static readonly DependencyProperty RequestingDocumentPasswordTemplateProperty = DependencyProperty.Register("RequestingDocumentPasswordTemplate", typeof(DataTemplate), typeof(PreviewControl), new PropertyMetadata(null));

        public DataTemplate RequestingDocumentPasswordTemplate
        {
            get { return (DataTemplate)GetValue(RequestingDocumentPasswordTemplateProperty); }
            set { SetValue(RequestingDocumentPasswordTemplateProperty, value); }
        }
        #region IsRequestingDocumentPassword
        /// <summary>
        /// True while the viewer is in RequestPassword mode. It also makes the next OpenPdf call
        /// with a non-empty password unlock with ShowPdf instead of a plain open.
        /// </summary>
        public static readonly DependencyProperty IsRequestingDocumentPasswordProperty = DependencyProperty.Register("IsRequestingDocumentPassword", typeof(bool), typeof(PreviewControl), new PropertyMetadata(false));

        public bool IsRequestingDocumentPassword
        {
            get { return (bool)GetValue(IsRequestingDocumentPasswordProperty); }
            protected set { SetValue(IsRequestingDocumentPasswordProperty, value); }
        }

        /// <summary>
        /// Text typed into the password view. OpenPdf clears it each time the password view is
        /// shown; PasswordEnteredCommand and RemoveSecurity read it.
        /// </summary>
        internal static readonly DependencyProperty PasswordProperty = DependencyProperty.Register("Password", typeof(string), typeof(PreviewControl), new PropertyMetadata(string.Empty));

        internal string Password
        {
            get { return (string)GetValue(PasswordProperty); }
            set { SetValue(PasswordProperty, value); }
        }

        /// <summary>
        /// Set in InitializeCommands; reopens CurrentDocument in the active viewer using Password.
        /// </summary>
        internal static readonly DependencyProperty PasswordEnteredCommandProperty = DependencyProperty.Register("PasswordEnteredCommand", typeof(ICommand), typeof(PreviewControl), new PropertyMetadata(null));

        internal ICommand PasswordEnteredCommand
        {
            get { return (ICommand)GetValue(PasswordEnteredCommandProperty); }
            set { SetValue(PasswordEnteredCommandProperty, value); }
        }
        /// <summary>
        /// Set in InitializeCommands. On Return it runs PasswordEnteredCommand and marks the key
        /// event handled; other keys pass through untouched.
        /// </summary>
        internal static readonly DependencyProperty PasswordControlKeyUpCommandProperty = DependencyProperty.Register("PasswordControlKeyUpCommand", typeof(ICommand), typeof(PreviewControl), new PropertyMetadata(null));

        internal ICommand PasswordControlKeyUpCommand
        {
            get { return (ICommand)GetValue(PasswordControlKeyUpCommandProperty); }
            set { SetValue(PasswordControlKeyUpCommandProperty, value); }
        }
        #endregion
        #endregion

        #region CanZoom

        #region CanZoomIn

        /// <summary>
        /// Refreshed by UpdateValidActions from ZoomInCommand.CanExecute; the protected setter
        /// keeps outside code from writing it.
        /// </summary>
        public static readonly DependencyProperty CanZoomInProperty = DependencyProperty.Register("CanZoomIn", typeof(bool), typeof(PreviewControl), new PropertyMetadata(false));

        public bool CanZoomIn
        {
            get { return (bool)GetValue(CanZoomInProperty); }
            protected set { SetValue(CanZoomInProperty, value); }
        }
        #endregion

        #region CanZoomOut

        /// <summary>
        /// Refreshed by UpdateValidActions from ZoomOutCommand.CanExecute.
        /// </summary>
        public static readonly DependencyProperty CanZoomOutProperty = DependencyProperty.Register("CanZoomOut", typeof(bool), typeof(PreviewControl), new PropertyMetadata(false));

        public bool CanZoomOut
        {
            get { return (bool)GetValue(CanZoomOutProperty); }
            protected set { SetValue(CanZoomOutProperty, value); }
        }
        #endregion

        #region CanZoom

        /// <summary>
        /// Equals CanZoomIn || CanZoomOut, written by UpdateValidActions. Its setter is public, but
        /// the next refresh overwrites any outside value.
        /// </summary>
        public static readonly DependencyProperty CanZoomProperty = DependencyProperty.Register("CanZoom", typeof(bool), typeof(PreviewControl), new PropertyMetadata(false));

        public bool CanZoom
        {
            get { return (bool)GetValue(CanZoomProperty); }
            set { SetValue(CanZoomProperty, value); }
        }
        #endregion

        #endregion

        #region CanRotate

        /// <summary>
        /// Mirrors only the clockwise view-rotation command. The other three rotate commands use
        /// the same condition, so the value holds for all four.
        /// </summary>
        public static readonly DependencyProperty CanRotateProperty = DependencyProperty.Register("CanRotate", typeof(bool), typeof(PreviewControl), new PropertyMetadata(false));

        public bool CanRotate
        {
            get { return (bool)GetValue(CanRotateProperty); }
            protected set { SetValue(CanRotateProperty, value); }
        }
        #endregion

        #region CanGoToNextPage

        /// <summary>
        /// True while a valid document is open and the current page is below the page count.
        /// </summary>
        public static readonly DependencyProperty CanGoToNextPageProperty = DependencyProperty.Register("CanGoToNextPage", typeof(bool), typeof(PreviewControl), new PropertyMetadata(false));

        public bool CanGoToNextPage
        {
            get { return (bool)GetValue(CanGoToNextPageProperty); }
            protected set { SetValue(CanGoToNextPageProperty, value); }
        }
        #endregion

        #region CanGoToPreviousPage

        /// <summary>
        /// True while a valid document is open and the current page is above 1.
        /// </summary>
        public static readonly DependencyProperty CanGoToPreviousPageProperty = DependencyProperty.Register("CanGoToPreviousPage", typeof(bool), typeof(PreviewControl), new PropertyMetadata(false));

        public bool CanGoToPreviousPage
        {
            get { return (bool)GetValue(CanGoToPreviousPageProperty); }
            protected set { SetValue(CanGoToPreviousPageProperty, value); }
        }
        #endregion

        #region CanGoToFirstPage

        /// <summary>
        /// Same condition as CanGoToPreviousPage, because the first-page command shares that
        /// command's CanExecute.
        /// </summary>
        public static readonly DependencyProperty CanGoToFirstPageProperty = DependencyProperty.Register("CanGoToFirstPage", typeof(bool), typeof(PreviewControl), new PropertyMetadata(false));

        public bool CanGoToFirstPage
        {
            get { return (bool)GetValue(CanGoToFirstPageProperty); }
            protected set { SetValue(CanGoToFirstPageProperty, value); }
        }
        #endregion

        #region CanGoToLastPage

        /// <summary>
        /// Same condition as CanGoToNextPage, because the last-page command shares that command's
        /// CanExecute.
        /// </summary>
        public static readonly DependencyProperty CanGoToLastPageProperty = DependencyProperty.Register("CanGoToLastPage", typeof(bool), typeof(PreviewControl), new PropertyMetadata(false));

        public bool CanGoToLastPage
        {
            get { return (bool)GetValue(CanGoToLastPageProperty); }
            protected set { SetValue(CanGoToLastPageProperty, value); }
        }
        #endregion

        #region CanGoToPage

        /// <summary>
        /// Equals CanGoToFirstPage || CanGoToLastPage, so it is true for any valid document with
        /// more than one page. On page 1 of 3 the last-page check passes; on page 3 of 3 the
        /// first-page check passes; a one-page document passes neither.
        /// </summary>
        public static readonly DependencyProperty CanGoToPageProperty = DependencyProperty.Register("CanGoToPage", typeof(bool), typeof(PreviewControl), new PropertyMetadata(false));

        public bool CanGoToPage
        {
            get { return (bool)GetValue(CanGoToPageProperty); }
            set { SetValue(CanGoToPageProperty, value); }
        }
        #endregion

        #region ZoomFactorMin

        /// <summary>
        /// Lower bound for ZoomOutCommand's clamp and CanExecute. It is forwarded to an existing
        /// viewer; otherwise the PdfControl getter copies it later.
        /// </summary>
        public static readonly DependencyProperty ZoomFactorMinProperty = DependencyProperty.Register("ZoomFactorMin", typeof(double), typeof(PreviewControl), new PropertyMetadata(0.01, (o, e) =>
                                                                                                                                                                                     {
                                                                                                                                                                                         var instance = o as PreviewControl;
                                                                                                                                                                                         if (instance == null)
                                                                                                                                                                                         {
                                                                                                                                                                                             return;
                                                                                                                                                                                         }

                                                                                                                                                                                         if (instance.PdfControl == null)
                                                                                                                                                                                         {
                                                                                                                                                                                             return;
                                                                                                                                                                                         }

                                                                                                                                                                                         instance.PdfControl.ZoomFactorMin = (double)e.NewValue;
                                                                                                                                                                                     }));

        public double ZoomFactorMin
        {
            get { return (double)GetValue(ZoomFactorMinProperty); }
            set { SetValue(ZoomFactorMinProperty, value); }
        }
        #endregion

        #region ZoomFactorMax

        /// <summary>
        /// Upper bound for ZoomInCommand's clamp and CanExecute, forwarded and copied the same way
        /// as ZoomFactorMin.
        /// </summary>
        public static readonly DependencyProperty ZoomFactorMaxProperty = DependencyProperty.Register("ZoomFactorMax", typeof(double), typeof(PreviewControl), new PropertyMetadata(64.00, (o, e) =>
                                                                                                                                                                                     {
                                                                                                                                                                                         var instance = o as PreviewControl;
                                                                                                                                                                                         if (instance == null)
                                                                                                                                                                                         {
                                                                                                                                                                                             return;
                                                                                                                                                                                         }

                                                                                                                                                                                         if (instance.PdfControl == null)
                                                                                                                                                                                         {
                                                                                                                                                                                             return;
                                                                                                                                                                                         }

                                                                                                                                                                                         instance.PdfControl.ZoomFactorMax = (double)e.NewValue;
                                                                                                                                                                                     }));

        public double ZoomFactorMax
        {
            get { return (double)GetValue(ZoomFactorMaxProperty); }
            set { SetValue(ZoomFactorMaxProperty, value); }
        }
        #endregion

        #region ZoomFactor

        /// <summary>
        /// Zoom as a scale factor, with 1.0 as the default. OnCurrentZoomChanged keeps it in step
        /// with the viewer, and OnZoomFactorChanged pushes outside changes to the viewer.
        /// </summary>
        public static readonly DependencyProperty ZoomFactorProperty = DependencyProperty.Register("ZoomFactor", typeof(double), typeof(PreviewControl), new PropertyMetadata(1.00, OnZoomFactorChanged));

        public double ZoomFactor
        {
            get { return (double)GetValue(ZoomFactorProperty); }
            set { SetValue(ZoomFactorProperty, value); }
        }

        private static void OnZoomFactorChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var instance = d as PreviewControl;

            if (instance == null)
            {
                return;
            }

            if (instance.PdfControl == null)
            {
                return;
            }

            // Returns when the viewer already shows this zoom within 0.0001. OnCurrentZoomChanged
            // writes the viewer's zoom back into ZoomFactor; for example the viewer reports 1.25,
            // ZoomFactor becomes 1.25, the difference is 0, and SetZoomValue is not called a
            // second time.
            if (Math.Abs(instance.PdfControl.GetZoom() - (double)e.NewValue) < 0.0001)
            {
                return;
            }

            instance.SetZoomValue((double)e.NewValue);
        }
        #endregion

        #region PageCount

        /// <summary>
        /// Set from the viewer when a document is attached, and forced to 1 whenever a placeholder
        /// view replaces the viewer.
        /// </summary>
        public static readonly DependencyProperty PageCountProperty = DependencyProperty.Register("PageCount", typeof(int), typeof(PreviewControl), new PropertyMetadata(0));

        public int PageCount
        {
            get { return (int)GetValue(PageCountProperty); }
            set { SetValue(PageCountProperty, value); }
        }
        #endregion

        #region CurrentPage

        /// <summary>
        /// One-based, default 1. A change navigates through GoToPage, which turns the number back
        /// into text: 5 becomes "5" and parses to 5 again. An unchanged value is ignored.
        /// </summary>
        public static readonly DependencyProperty CurrentPageProperty = DependencyProperty.Register("CurrentPage", typeof(int), typeof(PreviewControl), new PropertyMetadata(1, (o, e) =>
                                                                                                                                                                         {
                                                                                                                                                                             var instance = o as PreviewControl;

                                                                                                                                                                             if (instance == null)
                                                                                                                                                                             {
                                                                                                                                                                                 return;
                                                                                                                                                                             }

                                                                                                                                                                             if ((int)e.OldValue == (int)e.NewValue)
                                                                                                                                                                             {
                                                                                                                                                                                 return;
                                                                                                                                                                             }

                                                                                                                                                                             // Page changes that come from the viewer also pass
                                                                                                                                                                             // through here, so the viewer is asked to go to the
                                                                                                                                                                             // page it already shows.
                                                                                                                                                                             instance.GoToPage(e.NewValue.ToString());
                                                                                                                                                                         }));

        public int CurrentPage
        {
            get { return (int)GetValue(CurrentPageProperty); }
            set { SetValue(CurrentPageProperty, value); }
        }
        #endregion

        #region IsNaviOpen

        /// <summary>
        /// Read by the PdfControl getter on first resolve to open or close the viewer's navigation
        /// bar.
        /// </summary>
        public static readonly DependencyProperty IsNaviOpenProperty = DependencyProperty.Register(nameof(IsNaviOpen), typeof(bool), typeof(PreviewControl), new PropertyMetadata(false, IsNaviOpenChanged));

        private static void IsNaviOpenChanged(DependencyObject o, DependencyPropertyChangedEventArgs e)
        {  
        }

        public bool IsNaviOpen
        {
            get { return (bool)GetValue(IsNaviOpenProperty); }
            set { SetValue(IsNaviOpenProperty, value); }
        }
        #endregion

        #region Remove Security

        /// <summary>
        /// When true, a successful password unlock also rewrites the file on disk without security
        /// and opens it again; see RemoveSecurity.
        /// </summary>
        public static readonly DependencyProperty RemovePasswordSecurityProperty = DependencyProperty.Register("RemovePasswordSecurity", typeof(bool), typeof(PreviewControl), new PropertyMetadata(false));

        public bool RemovePasswordSecurity
        {
            get { return (bool)GetValue(RemovePasswordSecurityProperty); }
            set { SetValue(RemovePasswordSecurityProperty, value); }
        }

        public static readonly DependencyProperty IsEyeToShowPasswortVisibleProperty = DependencyProperty.Register("IsEyeToShowPasswortVisible", typeof(bool), typeof(PreviewControl), new PropertyMetadata(true));

        public bool IsEyeToShowPasswortVisible
        {
            get { return (bool)GetValue(IsEyeToShowPasswortVisibleProperty); }
            set { SetValue(IsEyeToShowPasswortVisibleProperty, value); }
        }

        #endregion
        #endregion

        #region Properties (Calculated)

        /// <summary>
        /// The active viewer's PDFDoc, or null while no viewer has been resolved. The page
        /// commands' CanExecute checks it.
        /// </summary>
        private PDFDoc Document
        {
            get { return GetActiveDocument(); }
        }

        /// <summary>
        /// Three slots created in InitializeData and used as the AnimationView's ItemsSource. Each
        /// slot holds a file path or an empty string; slots are overwritten but never added or
        /// removed.
        /// </summary>
        protected List<string> Documents { get; private set; }

        /// <summary>
        /// Taken from the active viewer and cached on first success. While no viewer exists it
        /// returns null and tries again on the next access.
        /// </summary>
        public ToolManager ToolManager
        {
            get
            {
                var toolManager = _toolManager;

                if (toolManager == null)
                {
                    if (PdfControl == null)
                    {
                        return null;
                    }

                    toolManager = PdfControl.ToolManager;

                    _toolManager = toolManager;
                }

                return toolManager;
            }
        }

        /// <summary>
        /// On first access, finds the first PdfViewUserControl under the AnimationView's current
        /// slot and caches it; later calls return the cached control even after SelectedIndex
        /// changes. It returns null until the content host exists.
        /// </summary>
        private PdfViewUserControl PdfControl
        {
            get
            {
                if ((_activePdfControl != null) || (_parentControl == null))
                {
                    return _activePdfControl;
                }

                var parent = _parentControl.CurrentDocumentControl;

                // OnDpSearchCallback accepts every candidate, so the first PdfViewUserControl
                // found is the one taken.
                _activePdfControl = Infragistics.Windows.Utilities.GetDescendantFromType<PdfViewUserControl>(parent, false, OnDpSearchCallback);
                // The viewer follows this control's FocusVisualStyle through a binding.
                _activePdfControl.SetBinding(FocusVisualStyleProperty, new Binding("FocusVisualStyle")
                {
                    Source = this,
                });

                // These subscriptions happen once, because this block runs only while no control
                // is cached.
                _activePdfControl.CurrentPageNumberChanged += OnCurrentPageNumberChanged;
                _activePdfControl.SetDoc += OnSetDoc;
                _activePdfControl.SaveModifiedDocument += OnSaveModifiedDocument;
                _activePdfControl.RequestPassword += OnRequestPassword;

                // Any document load refreshes the Can* properties.
                _activePdfControl.DocumentLoaded += (o, e) =>
                {
                    UpdateValidActions();
                };

                // Rebuilds the flat Bookmarks list from the viewer's bookmark tree.
                _activePdfControl.BookmarksChanged += (o, e) =>
                {
                    UpdateBookmarks();
                };

                _activePdfControl.ReceiptStampChanged += OnReceiptStampChanged;

                // Inside this block PdfControl returns the control just cached, so the search does
                // not run again. If the viewer has no CurrentView at this moment, its zoom,
                // set-doc and page events are never wired.
                if (_activePdfControl.CurrentView != null)
                {
                    PdfControl.CurrentView.CurrentZoomChanged += OnCurrentZoomChanged;

                    // On each new document: restores ZoomFactor in Zoom mode, publishes the page
                    // count, scrolls to the top and refreshes the Can* properties.
                    PdfControl.CurrentView.OnSetDoc += viewer =>
                    {
                        if (PageViewMode == PdfPageViewMode.Zoom)
                        {
                            SetZoomValue(ZoomFactor);
                        }

                        PageCount = viewer.GetPageCount();
                        viewer.SetVScrollPos(0);
                        UpdateValidActions();
                    };

                    // Page changes are posted to the dispatcher. Writing CurrentPage runs its
                    // callback, which calls GoToPage with the page the viewer already shows.
                    PdfControl.CurrentView.CurrentPageNumberChanged += (viewer, currentPage, totalPages) =>
                    {
                        Dispatcher.BeginInvoke(new System.Action(() =>
                                               {
                                                   CurrentPage = currentPage;
                                                   UpdateValidActions();
                                               }));
                    };
                }

                // Copies values that may have been set before the viewer existed, because their
                // change callbacks skip while it is null.
                _activePdfControl.ZoomFactorMin = ZoomFactorMin;
                _activePdfControl.ZoomFactorMax = ZoomFactorMax;

                _activePdfControl.ToolManager.SuppressContextMenu = SuppressContextMenu;
                _activePdfControl.ToolManager.ContextMenuType = ContextMenuType;
                _activePdfControl.ToolManager.SuppressLinkExecutionGoto = SuppressLinkExecutionGoto;
                _activePdfControl.ToolManager.SuppressLinkExecutionUri = SuppressLinkExecutionUri;
                // IsNaviOpen is applied only here, on first resolve.
                if (IsNaviOpen)
                {
                    _activePdfControl.OpenNavibar();
                }
                else 
                {
                    _activePdfControl.CloseNavibar();
                }
                return _activePdfControl;
            }
        }

        /// <summary>
        /// Finds and caches the viewer in the next slot. It gets no event wiring; SetZoomValue uses
        /// it only to keep its zoom in step.
        /// </summary>
        private PdfViewUserControl PdfControlNextDocument
        {
            get
            {
                if ((_nextDocumentPdfControl != null) || (_parentControl == null))
                {
                    return _nextDocumentPdfControl;
                }

                var parent = _parentControl.NextDocumentControl;

                _nextDocumentPdfControl = Infragistics.Windows.Utilities.GetDescendantFromType<PdfViewUserControl>(parent, false, OnDpSearchCallback);
                return _nextDocumentPdfControl;
            }
        }

        /// <summary>
        /// Finds and caches the viewer in the previous slot, for SetZoomValue only, like
        /// PdfControlNextDocument.
        /// </summary>
        private PdfViewUserControl PdfControlPreviousDocument
        {
            get
            {
                if ((_previousDocumentPdfControl != null) || (_parentControl == null))
                {
                    return _previousDocumentPdfControl;
                }

                var parent = _parentControl.PreviousDocumentControl;

                _previousDocumentPdfControl = Infragistics.Windows.Utilities.GetDescendantFromType<PdfViewUserControl>(parent, false, OnDpSearchCallback);
                return _previousDocumentPdfControl;
            }
        }

        /// <summary>
        /// Shared gate for the navigation, zoom, page and rotation commands: true when the last
        /// open failed or no path is set.
        /// </summary>
        protected bool IsInvalidOrEmptyDocument
        {
            get { return IsInvalidDocument || (string.IsNullOrEmpty(CurrentDocument)); }
        }

        #region ContentHost

        private ContentControl _contentHost;

        private ContentControl ContentHost
        {
            get { return _contentHost; }
            // Builds the AnimationView on the first non-null assignment and reuses it afterwards.
            // If the template is applied again, the same slot viewers and cached PdfControl are
            // kept.
            set
            {
                _contentHost = value;

                if (_contentHost == null)
                {
                    return;
                }

                if (_pdfViewer == null)
                {
                    _pdfViewer = GetContentHost();
                }

                _contentHost.Content = _pdfViewer;
            }
        }
        #endregion

        #region Fields

        /// <summary>
        /// Created in GetContentHost; null until OnApplyTemplate assigns ContentHost, and the slot
        /// getters return null until then.
        /// </summary>
        private AnimationView _parentControl;

        private ToolManager _toolManager;

        private PdfViewUserControl _activePdfControl;

        private PdfViewUserControl _nextDocumentPdfControl;

        private PdfViewUserControl _previousDocumentPdfControl;

        /// <summary>
        /// A public delegate field rather than an event; OnCurrentPageNumberChanged calls it with
        /// the viewer, the current page and the page count.
        /// </summary>
        public PDFViewWPF.CurrentPageNumberChangedHandler CurrentPageNumberChanged;

        /// <summary>
        /// The AnimationView, built once. It becomes the host's content whenever the viewer should
        /// be visible.
        /// </summary>
        private FrameworkElement _pdfViewer;

        /// <summary>
        /// Sentinel far outside the control. ContentHost_MouseUp compares it by value to tell that
        /// no left-button press is pending.
        /// </summary>
        private static readonly Point DefaultInteractionStartPoint = new Point(-2000, -2000);
        #endregion

        #endregion

        #region Constructors

        /// <summary>
        /// Makes the control look up its default style under its own type key.
        /// </summary>
        static PreviewControl()
        {
            DefaultStyleKeyProperty.OverrideMetadata(typeof(PreviewControl), new FrameworkPropertyMetadata(typeof(PreviewControl)));
        }

        /// <summary>
        /// Order matters: PDFNet gets its license and temp path first, and Documents must exist
        /// before OnApplyTemplate builds the AnimationView over it.
        /// </summary>
        public PreviewControl()
        {
            LicenseControls();
            InitializePdfNet();

            InitializeData();
            InitializeCommands();
        }
        #endregion

        #region Commands

        #region ShowNextDocumentCommand

        /// <summary>
        /// Assigned in InitializeCommands and executed by a left-moving swipe when the view cannot
        /// scroll further right.
        /// </summary>
        public static readonly DependencyProperty ShowNextDocumentCommandProperty = DependencyProperty.Register("ShowNextDocumentCommand", typeof(ICommand), typeof(PreviewControl), new PropertyMetadata(null));

        public ICommand ShowNextDocumentCommand
        {
            get { return (ICommand)GetValue(ShowNextDocumentCommandProperty); }
            set { SetValue(ShowNextDocumentCommandProperty, value); }
        }

        /// <summary>
        /// Marks the change as a Left swipe, so ShowDocument switches slots instead of only setting
        /// CurrentDocument. Null or empty paths are ignored.
        /// </summary>
        public void ShowNextDocument(string document)
        {
            if (string.IsNullOrEmpty(document))
            {
                return;
            }

            SwipeDirection = PreviewSwipeDirections.Left;

            ShowDocument(document);
        }
        #endregion

        #region ShowPreviousDocumentCommand

        /// <summary>
        /// Assigned in InitializeCommands and executed by HandleInputDeviceDelta's second branch
        /// when the view cannot scroll further left.
        /// </summary>
        public static readonly DependencyProperty ShowPreviousDocumentCommandProperty = DependencyProperty.Register("ShowPreviousDocumentCommand", typeof(ICommand), typeof(PreviewControl), new PropertyMetadata(null));

        public ICommand ShowPreviousDocumentCommand
        {
            get { return (ICommand)GetValue(ShowPreviousDocumentCommandProperty); }
            set { SetValue(ShowPreviousDocumentCommandProperty, value); }
        }

        /// <summary>
        /// Same as ShowNextDocument, but with a Right swipe.
        /// </summary>
        public void ShowPreviousDocument(string document)
        {
            if (string.IsNullOrEmpty(document))
            {
                return;
            }

            SwipeDirection = PreviewSwipeDirections.Right;

            ShowDocument(document);
        }
        #endregion

        #region GoToBookmarkCommand

        /// <summary>
        /// Flattens the viewer's bookmark tree depth-first and selects the first item whose Tag
        /// equals the given bookmark. No match does nothing.
        /// </summary>
        public RelayCommand<Bookmark> GoToBookmarkCommand
        {
            get
            {
                return new RelayCommand<Bookmark>(bookmark =>
                                                  {
                                                      var tvi = FlattenTreeViewItems(PdfControl.BookMarkTree.Items).FirstOrDefault(item => ((Bookmark)item.Tag) == bookmark);

                                                      if (tvi != null)
                                                      {
                                                          tvi.IsSelected = true;
                                                      }
                                                  });
            }
        }

        #endregion

        #region GoToNextPageCommand

        /// <summary>
        /// Each get builds a new RelayCommand, so CanExecute always reads current state but nothing
        /// stays subscribed to CanExecuteChanged. Bindings use the Can* properties that
        /// UpdateValidActions refreshes.
        /// </summary>
        protected RelayCommand GoToNextPageCommand
        {
            get
            {
                // Allowed only with a valid document whose current page is below its page count;
                // page 3 of 3 disables it.
                return new RelayCommand(() =>
                                        {
                                            PdfControl.NextPage();
                                        },
                                        () => IsInvalidOrEmptyDocument == false && Document != null && PdfControl.GetCurrentPageNumber() < PdfControl.GetPageCount());
            }
        }

        /// <summary>
        /// Checks CanExecute first, so a call on the last page or with no document does nothing.
        /// </summary>
        public void GoToNextPage()
        {
            if (GoToNextPageCommand.CanExecute(null))
            {
                GoToNextPageCommand.Execute(null);
            }
        }
        #endregion

        #region GoToPreviousPageCommand

        protected RelayCommand GoToPreviousPageCommand
        {
            get
            {
                // Allowed only with a valid document whose current page is above 1.
                return new RelayCommand(() =>
                                        {
                                            PdfControl.PrevPage();
                                        },
                                        () => IsInvalidOrEmptyDocument == false && Document != null && PdfControl.GetCurrentPageNumber() > 1);
            }
        }

        /// <summary>
        /// Does nothing on page 1 or with no document.
        /// </summary>
        public void GoToPreviousPage()
        {
            if (GoToPreviousPageCommand.CanExecute(null))
            {
                GoToPreviousPageCommand.Execute(null);
            }
        }
        #endregion

        #region GoToLastPageCommand

        protected RelayCommand GoToLastPageCommand
        {
            get
            {
                // Same condition as GoToNextPageCommand: enabled unless the viewer is already on
                // the last page.
                return new RelayCommand(() =>
                                        {
                                            PdfControl.LastPage();
                                        },
                                        () => IsInvalidOrEmptyDocument == false && Document != null && PdfControl.GetCurrentPageNumber() < PdfControl.GetPageCount());
            }
        }

        /// <summary>
        /// Does nothing on the last page or with no document.
        /// </summary>
        public void GoToLastPage()
        {
            if (GoToLastPageCommand.CanExecute(null))
            {
                GoToLastPageCommand.Execute(null);
            }
        }
        #endregion

        #region GoToFirstPageCommand

        protected RelayCommand GoToFirstPageCommand
        {
            get
            {
                // Same condition as GoToPreviousPageCommand: enabled unless the viewer is already
                // on page 1.
                return new RelayCommand(() =>
                                        {
                                            PdfControl.FirstPage();
                                        },
                                        () => IsInvalidOrEmptyDocument == false && Document != null && PdfControl.GetCurrentPageNumber() > 1);
            }
        }

        /// <summary>
        /// Does nothing on page 1 or with no document.
        /// </summary>
        public void GoToFirstPage()
        {
            if (GoToFirstPageCommand.CanExecute(null))
            {
                GoToFirstPageCommand.Execute(null);
            }
        }
        #endregion

        #region GoToPageCommand

        protected RelayCommand<string> GoToPageCommand
        {
            get
            {
                // Takes page text: " 7 " becomes 7. Text that does not parse, or that parses to
                // zero or less, fails CanExecute.
                return new RelayCommand<string>(pageNumber =>
                                                {
                                                    var intPageNumber = ExtractPageNumber(pageNumber);

                                                    if (intPageNumber > 0)
                                                    {
                                                        PdfControl.SetCurrentPage(intPageNumber);
                                                    }
                                                },
                                                pageNumber => IsInvalidOrEmptyDocument == false && ExtractPageNumber(pageNumber) > 0);
            }
        }

        /// <summary>
        /// Called by the CurrentPage callback as well as by outside code.
        /// </summary>
        public void GoToPage(string pageNumber)
        {
            if (GoToPageCommand.CanExecute(pageNumber))
            {
                GoToPageCommand.Execute(pageNumber);
            }
        }

        #endregion

        #region ScrollToPageTopCommand

        /// <summary>
        /// For page 1 it scrolls to 0. For a later page it converts point (0, 0) of page pageNumber
        /// - 1 into canvas coordinates and scrolls to that y times the current zoom. Page numbers
        /// below 1 fail CanExecute.
        /// </summary>
        public RelayCommand<int> ScrollToPageTopCommand
        {
            get
            {
                return new RelayCommand<int>(pageNumber =>
                                             {
                                                 double x = 0, y = 0;

                                                 if (pageNumber > 1)
                                                     PdfControl.CurrentView.ConvPagePtToCanvasPt(ref x, ref y, pageNumber - 1);

                                                 PdfControl.CurrentView.SetVScrollPos(y * PdfControl.CurrentView.Zoom);
                                             },
                                             pageNumber => IsInvalidOrEmptyDocument == false && pageNumber > 0);
            }
        }

        /// <summary>
        /// Runs only for a valid document and a page number of at least 1.
        /// </summary>
        public void ScrollToPageTop(int pageNumber)
        {
            if (ScrollToPageTopCommand.CanExecute(pageNumber))
            {
                ScrollToPageTopCommand.Execute(pageNumber);
            }
        }

        #endregion

        #region ZoomInCommand

        /// <summary>
        /// Multiplies the viewer's zoom by 1.25 and clamps at ZoomFactorMax: 1.0 becomes 1.25, and
        /// 60 becomes 75, clamped to 64 with the default bound. CanExecute reads ZoomFactor rather
        /// than the viewer, which OnCurrentZoomChanged keeps equal.
        /// </summary>
        protected RelayCommand ZoomInCommand
        {
            get
            {
                return new RelayCommand(() =>
                                        {
                                            var zoom = PdfControl.GetZoom() * 1.25;

                                            if (zoom > ZoomFactorMax)
                                            {
                                                zoom = ZoomFactorMax;
                                            }

                                            SetZoomValue(zoom);
                                        },
                                        () => IsInvalidOrEmptyDocument == false && ZoomFactor < ZoomFactorMax);
            }
        }

        /// <summary>
        /// Does nothing once ZoomFactor has reached ZoomFactorMax.
        /// </summary>
        public void ZoomIn()
        {
            if (ZoomInCommand.CanExecute(null))
            {
                ZoomInCommand.Execute(null);
            }
        }

        #endregion

        #region ZoomOutCommand

        /// <summary>
        /// Divides the viewer's zoom by 1.25 and clamps at ZoomFactorMin: 1.0 becomes 0.8, and
        /// 0.012 becomes 0.0096, clamped to 0.01.
        /// </summary>
        public RelayCommand ZoomOutCommand
        {
            get
            {
                return new RelayCommand(() =>
                                        {
                                            var zoom = PdfControl.GetZoom() / 1.25;

                                            if (zoom < ZoomFactorMin)
                                            {
                                                zoom = ZoomFactorMin;
                                            }

                                            SetZoomValue(zoom);
                                        },
                                        () => IsInvalidOrEmptyDocument == false && ZoomFactor > ZoomFactorMin);
            }
        }

        /// <summary>
        /// Does nothing once ZoomFactor has reached ZoomFactorMin.
        /// </summary>
        public void ZoomOut()
        {
            if (ZoomOutCommand.CanExecute(null))
            {
                ZoomOutCommand.Execute(null);
            }
        }

        #endregion

        #region SetZoomCommand

        /// <summary>
        /// Takes a percentage as text: "150" becomes 1.5 after dividing by 100. Parsing uses the
        /// current culture; zero, negative or unparsable input is ignored, and the result is not
        /// clamped to the zoom bounds here.
        /// </summary>
        protected RelayCommand<string> SetZoomCommand
        {
            get
            {
                return new RelayCommand<string>(zoomValue =>
                                                {
                                                    var intZoomValue = ExtractZoomValue(zoomValue);

                                                    if (intZoomValue > 0)
                                                    {
                                                        SetZoomValue(intZoomValue / 100);
                                                    }
                                                },
                                                zoomValue => IsInvalidOrEmptyDocument == false);
            }
        }

        #endregion
        #endregion

        #region Commands (PageViewMode)

        #region ViewModeFitPageCommand

        /// <summary>
        /// Run from UpdatePageViewMode. Like the other view-mode and presentation commands, it has
        /// no CanExecute condition.
        /// </summary>
        protected RelayCommand ViewModeFitPageCommand
        {
            get
            {
                return new RelayCommand(() =>
                                                    {
                                                        PdfControl.SetPageViewMode(PDFViewWPF.PageViewMode.e_fit_page);
                                                    });
            }
        }
        #endregion

        #region ViewModeFitHeightCommand

        protected RelayCommand ViewModeFitHeightCommand
        {
            get
            {
                return new RelayCommand(() =>
                                                    {
                                                        PdfControl.SetPageViewMode(PDFViewWPF.PageViewMode.e_fit_height);
                                                    });
            }
        }
        #endregion

        #region ViewModeFitWidthCommand

        /// <summary>
        /// Public, unlike the other fit commands; FitWidth is also the default PageViewMode.
        /// </summary>
        public RelayCommand ViewModeFitWidthCommand
        {
            get
            {
                return new RelayCommand(() =>
                                                    {
                                                        PdfControl.SetPageViewMode(PDFViewWPF.PageViewMode.e_fit_width);
                                                    });
            }
        }
        #endregion

        #region ViewModeZoomCommand

        /// <summary>
        /// Switches the viewer to free zoom; OpenPdf and the viewer's set-doc handler then restore
        /// ZoomFactor in this mode.
        /// </summary>
        protected RelayCommand ViewModeZoomCommand
        {
            get
            {
                return new RelayCommand(() =>
                                                    {
                                                        PdfControl.SetPageViewMode(PDFViewWPF.PageViewMode.e_zoom);
                                                    });
            }
        }
        #endregion
        #endregion

        #region Commands (PagePresentationMode)

        #region PresentationModeSinglePageCommand

        /// <summary>
        /// The presentation commands are run from OnPagePresentationModeChanged and act directly on
        /// the active viewer.
        /// </summary>
        protected RelayCommand PresentationModeSinglePageCommand
        {
            get
            {
                return new RelayCommand(() =>
                                                    {
                                                        PdfControl.PageSingle();
                                                    });
            }
        }
        #endregion

        #region PresentationModeSingleContinuousCommand

        protected RelayCommand PresentationModeSingleContinuousCommand
        {
            get
            {
                return new RelayCommand(() =>
                                                    {
                                                        PdfControl.PageSingleContinuous();
                                                    });
            }
        }
        #endregion

        #region PresentationModeFacingCommand

        protected RelayCommand PresentationModeFacingCommand
        {
            get
            {
                return new RelayCommand(() =>
                                                    {
                                                        PdfControl.PageFacing();
                                                    });
            }
        }
        #endregion

        #region PresentationModeFacingContinuousCommand

        protected RelayCommand PresentationModeFacingContinuousCommand
        {
            get
            {
                return new RelayCommand(() =>
                                                    {
                                                        PdfControl.PageFacingContinuous();
                                                    });
            }
        }
        #endregion

        #region PresentationModeFacingCoverCommand

        protected RelayCommand PresentationModeFacingCoverCommand
        {
            get
            {
                return new RelayCommand(() =>
                                                    {
                                                        PdfControl.PageFacingCover();
                                                    });
            }
        }
        #endregion

        #region PresentationModeFacingCoverContinuousCommand

        protected RelayCommand PresentationModeFacingCoverContinuousCommand
        {
            get
            {
                return new RelayCommand(() =>
                                                    {
                                                        PdfControl.PageFacingCoverContinous();
                                                    });
            }
        }
        #endregion
        #endregion

        #region Commands (Cursor)

        #endregion

        #region Commands (Cursor-Rotation)

        #region RotateClockwiseCommand

        /// <summary>
        /// Rotates the view. It requires a valid document, AllowRotation, a resolved viewer, and a
        /// viewer that permits document manipulation.
        /// </summary>
        protected RelayCommand RotateClockwiseCommand
        {
            get
            {
                return new RelayCommand(() =>
                                        {
                                            PdfControl.RotateClockwiseView();
                                        },
                                        () => IsInvalidOrEmptyDocument == false && AllowRotation && (PdfControl != null) && PdfControl.IsDocumentManipulationAllowed);
            }
        }

        /// <summary>
        /// Does nothing when rotation is not allowed or there is no valid document.
        /// </summary>
        public void RotateClockwise()
        {
            if (RotateClockwiseCommand.CanExecute(null))
            {
                RotateClockwiseCommand.Execute(null);
            }
        }
        #endregion

        #region RotateCounterClockwiseCommand

        /// <summary>
        /// Same condition as RotateClockwiseCommand, turning the other way.
        /// </summary>
        protected RelayCommand RotateCounterClockwiseCommand
        {
            get
            {
                return new RelayCommand(() =>
                                        {
                                            PdfControl.RotateCounterClockwiseView();
                                        },
                                        () => IsInvalidOrEmptyDocument == false && AllowRotation && (PdfControl != null) && PdfControl.IsDocumentManipulationAllowed);
            }
        }

        /// <summary>
        /// Guarded by the same CanExecute as the other rotations.
        /// </summary>
        public void RotateCounterClockwise()
        {
            if (RotateCounterClockwiseCommand.CanExecute(null))
            {
                RotateCounterClockwiseCommand.Execute(null);
            }
        }
        #endregion

        #region RotateClockwiseDocumentCommand

        /// <summary>
        /// Rotates the document itself rather than the view, under the same condition as the view
        /// rotations.
        /// </summary>
        protected RelayCommand RotateClockwiseDocumentCommand
        {
            get
            {
                return new RelayCommand(() =>
                                        {
                                            PdfControl.RotateClockwiseDocument();
                                        },
                                        () => IsInvalidOrEmptyDocument == false && AllowRotation && (PdfControl != null) && PdfControl.IsDocumentManipulationAllowed);
            }
        }

        /// <summary>
        /// Guarded by the shared rotation condition.
        /// </summary>
        public void RotateClockwiseDocument()
        {
            if (RotateClockwiseDocumentCommand.CanExecute(null))
            {
                RotateClockwiseDocumentCommand.Execute(null);
            }
        }
        #endregion

        #region RotateCounterClockwiseDocumentCommand

        /// <summary>
        /// Document rotation the other way, under the shared rotation condition.
        /// </summary>
        protected RelayCommand RotateCounterClockwiseDocumentCommand
        {
            get
            {
                return new RelayCommand(() =>
                                        {
                                            PdfControl.RotateCounterClockwiseDocument();
                                        },
                                        () => IsInvalidOrEmptyDocument == false && AllowRotation && (PdfControl != null) && PdfControl.IsDocumentManipulationAllowed);
            }
        }

        /// <summary>
        /// Guarded by the shared rotation condition.
        /// </summary>
        public void RotateCounterClockwiseDocument()
        {
            if (RotateCounterClockwiseDocumentCommand.CanExecute(null))
            {
                RotateCounterClockwiseDocumentCommand.Execute(null);
            }
        }
        #endregion
        #endregion

        #region Private Methods

        /// <summary>
        /// Initializes PDFNet with a license key. It runs on every construction, before the temp
        /// path is set.
        /// </summary>
        private static void LicenseControls()
        {
            PDFNet.Initialize("YOUR_PDFNET_LICENSE_KEY");
        }

        /// <summary>
        /// Picks PDFNet's temp folder: PdfViewerCreationOptions.Instance.TempPath when that is set,
        /// otherwise a per-login Temp folder under Benutzer beside the executable.
        /// </summary>
        private static void InitializePdfNet()
        {
            var tempPath = PdfViewerCreationOptions.Instance.TempPath;

            string pdfPath;

            if (string.IsNullOrEmpty(tempPath))
            {
                // Login number 1 is used whenever no executable path is known.
                var loginNumber = 1;
                var exePaths = RARuntime.Instance.RAPlatz.sExePath;

                if (string.IsNullOrEmpty(exePaths))
                {
                    // Falls back to an "ra" folder on the system drive: C:\Windows\System32 gives
                    // C:\ra, and the result is C:\ra\Benutzer\1\Temp.
                    exePaths = Path.Combine(Path.GetPathRoot(Environment.SystemDirectory), "ra");
                }
                else
                {
                    // Uses the executable's directory and the user's lNummer: D:\prog\app.exe with
                    // 7 gives D:\prog\Benutzer\7\Temp.
                    exePaths = Path.GetDirectoryName(RARuntime.Instance.RAPlatz.sExePath);

                    loginNumber = RARuntime.Instance.RABenutzer.lNummer;
                }

                pdfPath = Path.Combine(exePaths, string.Format(@"Benutzer\{0}\Temp", loginNumber));
            }
            else
            {
                pdfPath = tempPath;
            }

            PDFNet.SetTempPath(pdfPath);
            // Disk caching comes from the same options object.
            PDFNet.SetDefaultDiskCachingEnabled(PdfViewerCreationOptions.Instance.IsCachingEnabled);
        }

        private void InitializeData()
        {
            // Three empty slots, one per AnimationView item. The (SelectedIndex + 1) %
            // Documents.Count index arithmetic relies on slots only ever being overwritten.
            Documents = new List<string>
                        {
                            string.Empty,
                            string.Empty,
                            string.Empty
                        };

            PageBorderVisibility = true;
            SuppressContextMenu = false;
            // The control draws no border of its own.
            BorderBrush = Brushes.Transparent;
            BorderThickness = new Thickness(0);
        }

        private void InitializeCommands()
        {
            // Asks RequestNextDocumentToShow for a file. Nothing happens with no subscriber, a
            // cancelled request or an empty FileName; a supplied file goes to ShowNextDocument.
            ShowNextDocumentCommand = new RelayCommand(() =>
                                                       {
                                                           var handler = RequestNextDocumentToShow;

                                                           if (handler != null)
                                                           {
                                                               var args = new DocumentEventArgs(string.Empty);

                                                               handler(this, args);

                                                               if (args.Cancel)
                                                               {
                                                                   return;
                                                               }

                                                               if (string.IsNullOrEmpty(args.FileName) == false)
                                                               {
                                                                   ShowNextDocument(args.FileName);
                                                               }
                                                           }
                                                       });

            // Mirror of ShowNextDocumentCommand for the previous document, through
            // ShowPreviousDocument.
            ShowPreviousDocumentCommand = new RelayCommand(() =>
                                                           {
                                                               var handler = RequestPreviousDocumentToShow;

                                                               if (handler != null)
                                                               {
                                                                   var args = new DocumentEventArgs(string.Empty);

                                                                   handler(this, args);

                                                                   if (args.Cancel)
                                                                   {
                                                                       return;
                                                                   }

                                                                   if (string.IsNullOrEmpty(args.FileName) == false)
                                                                   {
                                                                       ShowPreviousDocument(args.FileName);
                                                                   }
                                                               }
                                                           });

            // Reopens the same path in the active viewer with the entered Password. While
            // IsRequestingDocumentPassword is true, OpenPdf unlocks with ShowPdf instead of a
            // plain open.
            PasswordEnteredCommand = new RelayCommand(() =>
                                                      {
                                                          OpenPdf(CurrentDocument, PdfControl, Password);
                                                      });

            PasswordControlKeyUpCommand = new RelayCommand<KeyEventArgs>(e =>
                                                                         {
                                                                             if (e.Key != Key.Return)
                                                                             {
                                                                                 return;
                                                                             }

                                                                             PasswordEnteredCommand.Execute(null);

                                                                             e.Handled = true;
                                                                         });
        }

        /// <summary>
        /// For a Left or Right swipe: clears all slots, puts the file in the slot after the
        /// selected one, selects that slot and opens the file, keeping the previous zoom. Any other
        /// direction only sets CurrentDocument, whose callback does the opening.
        /// </summary>
        private void ShowDocument(string filePath)
        {
            var index = (_parentControl.SelectedIndex + 1) % Documents.Count;

            switch (SwipeDirection)
            {
                case PreviewSwipeDirections.Left:
                case PreviewSwipeDirections.Right:
                {
                    // A swipe that arrives while the AnimationView is animating is dropped, not
                    // queued.
                    if (_parentControl.IsAnimating == false)
                    {
                        ResetOldDocuments();

                        Documents[index] = filePath;

                        // The zoom is read before the switch and applied again after opening, so
                        // the new document keeps it in all three slots.
                        var curZoom = ZoomFactor;

                        _parentControl.SelectedIndex = index;

                        // Calls the viewer's own OpenPdf, so the password, invalid and decryption
                        // handling in this class's OpenPdf is not run for swiped documents.
                        PdfControl.OpenPdf(filePath);

                        SetZoomValue(curZoom);
                    }

                    break;
                }
                default:
                {
                    CurrentDocument = filePath;
                    break;
                }
            }
        }

        private void ResetOldDocuments()
        {
            for (var i = 0; i < Documents.Count; ++i)
            {
                Documents[i] = string.Empty;
            }
        }

        /// <summary>
        /// Accepts every match, so the descendant search returns the first PdfViewUserControl it
        /// meets.
        /// </summary>
        private static bool OnDpSearchCallback(PdfViewUserControl dependencyObject)
        {
            return true;
        }

        private PDFDoc GetActiveDocument()
        {
            return PdfControl?.GetPDFDoc();
        }

        /// <summary>
        /// Builds the AnimationView once. Its items are the Documents slots, each rendered by a new
        /// PdfViewUserControl from a code-built DataTemplate; its SwipeDirection and
        /// FocusVisualStyle follow this control through bindings.
        /// </summary>
        private FrameworkElement GetContentHost()
        {
            _parentControl = new AnimationView
                            {
                                SelectedIndex = 0,
                                ItemsSource = Documents,
                            };
            _parentControl.SetBinding(AnimationView.SwipeDirectionProperty, new Binding("SwipeDirection")
                                                                            {
                                                                                Source = this,
                                                                            });
            // On load with no CurrentDocument set, the empty-document view replaces the viewer.
            _parentControl.Loaded += (o, e) =>
                                    {
                                        if (string.IsNullOrEmpty(CurrentDocument))
                                        {
                                            ShowEmptyDocument();
                                        }
                                    };
            _parentControl.ItemTemplate = new DataTemplate(typeof(PdfViewUserControl))
                                      {
                                          VisualTree = new FrameworkElementFactory(typeof(PdfViewUserControl)),
                                      };
            _parentControl.SetBinding(FocusVisualStyleProperty, new Binding("FocusVisualStyle")
                                                                {
                                                                    Source = this,
                                                                });

            return _parentControl;
        }

        private void SetZoomValue()
        {
            // Re-applies the current ZoomFactor to all slot viewers.
            SetZoomValue(ZoomFactor);
        }

        /// <summary>
        /// Sets one zoom on the active viewer and, where they are found, on the next and previous
        /// slot viewers, then updates the active viewer's layout. PdfControl is used without a null
        /// check, so a viewer must exist.
        /// </summary>
        private void SetZoomValue(double zoom)
        {
            PdfControl.SetZoom(zoom);

            PdfControlNextDocument?.SetZoom(zoom);

            PdfControlPreviousDocument?.SetZoom(zoom);

            PdfControl.UpdateLayout();
        }

        /// <summary>
        /// Collects every bookmark in the viewer's tree into a new list, parents before children.
        /// Assigning the list fires BookmarksChanged through the property callback.
        /// </summary>
        protected void UpdateBookmarks()
        {
            var result = new List<Bookmark>();

            AddTreeViewChildBookmarks(PdfControl.BookMarkTree.Items, result);

            Bookmarks = result;
        }

        private void AddTreeViewChildBookmarks(ItemCollection itemCollection, List<Bookmark> targetList)
        {
            // Items that are not TreeViewItem are skipped together with their subtrees. Items
            // whose Tag is not a Bookmark are skipped, but their children are still visited.
            foreach (var tvi in itemCollection.OfType<TreeViewItem>())
            {
                var bookmark = tvi.Tag as Bookmark;

                if (bookmark != null)
                {
                    targetList.Add(bookmark);
                }

                AddTreeViewChildBookmarks(tvi.Items, targetList);
            }
        }

        /// <summary>
        /// Returns every TreeViewItem in pre-order: A with children B and C gives A, B, C.
        /// </summary>
        private IEnumerable<TreeViewItem> FlattenTreeViewItems(ItemCollection itemCollection)
        {
            var result = new List<TreeViewItem>();

            foreach (var item in itemCollection.OfType<TreeViewItem>())
            {
                result.Add(item);
                result.AddRange(FlattenTreeViewItems(item.Items));
            }

            return result;
        }

        /// <summary>
        /// Copies each command's CanExecute into its Can* property for binding. It runs after
        /// document loads, page and zoom changes, placeholder views and AllowRotation changes.
        /// </summary>
        public void UpdateValidActions()
        {
            CanGoToFirstPage = GoToFirstPageCommand.CanExecute(null);
            CanGoToLastPage = GoToLastPageCommand.CanExecute(null);

            CanGoToNextPage = GoToNextPageCommand.CanExecute(null);
            CanGoToPreviousPage = GoToPreviousPageCommand.CanExecute(null);

            CanGoToPage = CanGoToFirstPage || CanGoToLastPage;

            CanRotate = RotateClockwiseCommand.CanExecute(null);

            CanZoomIn = ZoomInCommand.CanExecute(null);
            CanZoomOut = ZoomOutCommand.CanExecute(null);

            CanZoom = CanZoomIn || CanZoomOut;
        }
        #endregion

        #region Overrides

        /// <summary>
        /// When overridden in a derived class, is invoked whenever application code or internal processes (such as a rebuilding layout pass) call
        /// <see cref="M:System.Windows.Controls.Control.ApplyTemplate" />. In simplest terms, this means the method is called just before a UI
        /// element displays in an application. For more information, see Remarks.
        /// </summary>
        /// <inheritdoc />
        public override void OnApplyTemplate()
        {
            base.OnApplyTemplate();

            // Assigning ContentHost builds or reuses the AnimationView and makes it the host's
            // content.
            ContentHost = GetTemplateChild("PART_ContentHost") as ContentControl;

            if (ContentHost == null)
            {
                return;
            }

            // Swipe start and end are tracked on the host for both stylus and mouse input.
            ContentHost.StylusDown += ContentHost_StylusDown;
            ContentHost.StylusUp += ContentHost_StylusUp;
            ContentHost.MouseDown += ContentHost_MouseDown;
            ContentHost.MouseUp += ContentHost_MouseUp;
        }

        #endregion

        #region Event Handlers

        private void ContentHost_MouseUp(object sender, MouseButtonEventArgs e)
        {
            // Mouse events promoted from stylus input are skipped, because the stylus handlers
            // already track that contact.
            if (e.StylusDevice != null)
            {
                return;
            }

            if (_startPoint == DefaultInteractionStartPoint)
            {
                return;
            }

            // Evaluates the press-to-release movement, then always clears the start point so the
            // next release needs a new press.
            HandleInputDeviceDelta(_startPoint, e.GetPosition(this));

            _startPoint = DefaultInteractionStartPoint;
        }

        /// <summary>
        /// Decides whether a movement is a document swipe. Checks in order: a view exists, the tool
        /// is none or pan, |deltaX| &gt; 100 and |deltaY| &lt; 50, and the viewer is in Image or
        /// Pdf mode.
        /// </summary>
        private void HandleInputDeviceDelta(Point startingPoint, Point endingPoint)
        {
            var deltaX = endingPoint.X - startingPoint.X;
            var deltaY = endingPoint.Y - startingPoint.Y;

            if (PdfControl?.CurrentView == null)
            {
                return;
            }

            var toolModeType = ToolManager.ToolType.e_none;
            
            if (PdfControl.ToolManager?.CurrentTool != null)
            {
                toolModeType = PdfControl.ToolManager.CurrentTool.ToolMode;
            }

            if (_allowedToolTypesForSwipe.Contains(toolModeType) == false)
            {
                return;
            }

            if ((Math.Abs(deltaX) <= SwipeDeltaX) || (Math.Abs(deltaY) >= SwipeDeltaY))
            {
                return;
            }

            if (_allowedViewModesForSwipe.Contains(PdfControl.CurrentViewMode) == false)
            {
                return;
            }

            // A left-moving swipe, such as x 500 to 350 (deltaX -150), requests the next document
            // when the view cannot scroll further right.
            if (deltaX < 0 && PdfControl.CurrentView.CanViewerScrollRight() == false)
            {
                if ((ShowNextDocumentCommand != null) &&
                        ShowNextDocumentCommand.CanExecute(this))
                {
                    ShowNextDocumentCommand.Execute(this);
                }
            }
            else if (PdfControl.CurrentView.CanViewerScrollLeft() == false)
            {
                // Reached when the first condition fails and the view cannot scroll further left.
                // For a right-moving swipe such as deltaX +150, this requests the previous
                // document.
                if ((ShowPreviousDocumentCommand != null) &&
                        ShowPreviousDocumentCommand.CanExecute(this))
                {
                    ShowPreviousDocumentCommand.Execute(this);
                }
            }
        }

        private void ContentHost_MouseDown(object sender, MouseButtonEventArgs e)
        {
            // Stylus-promoted mouse events are ignored here as well.
            if (e.StylusDevice != null)
            {
                return;
            }

            // Only a left-button press records a start; any other button clears it, so its release
            // is ignored.
            if ((e.ButtonState == MouseButtonState.Pressed) && (e.ChangedButton == MouseButton.Left))
            {
                _startPoint = e.GetPosition(this);
            }
            else
            {
                _startPoint = DefaultInteractionStartPoint;
            }
        }

        private void ContentHost_StylusUp(object sender, StylusEventArgs e)
        {
            // Releases the viewer's stylus capture before any swipe checks.
            PdfControl.ReleaseStylusCapture();

            // Two or more recorded contacts form a multi-contact gesture: all are cleared and no
            // swipe is evaluated.
            if (_stylusStartPoints.Count > 1)
            {
                _stylusStartPoints.Clear();
                return;
            }

            if (_stylusStartPoints.Count == 0)
            {
                return;
            }

            // An up event from a device with no recorded down is ignored.
            if (_stylusStartPoints.ContainsKey(e.StylusDevice.Id) == false)
            {
                return;
            }

            if (PdfControl?.CurrentView == null)
            {
                return;
            }

            // The last point of the up event is the end of the swipe.
            HandleInputDeviceDelta(_stylusStartPoints[e.StylusDevice.Id].ToPoint(), e.GetStylusPoints(this).Last().ToPoint());

            // Removed so that a later up from the same device without a new down is ignored.
            _stylusStartPoints.Remove(e.StylusDevice.Id);
        }

        private void ContentHost_StylusDown(object sender, StylusDownEventArgs e)
        {
            // Stores, or overwrites, the last point of the down event as this device's start
            // point.
            var id = e.StylusDevice.Id;

            if (_stylusStartPoints.ContainsKey(id) == false)
            {
                _stylusStartPoints.Add(id, e.GetStylusPoints(this).Last());
            }
            else
            {
                _stylusStartPoints[id] = e.GetStylusPoints(this).Last();
            }
        }
        #endregion

        #region (Calculation methods)

        /// <summary>
        /// Trims and parses page text, returning 0 for null, blank or unparsable input: " 12 "
        /// gives 12 and "abc" gives 0. Negative numbers pass through, and callers reject anything
        /// below 1.
        /// </summary>
        private static int ExtractPageNumber(string pageNumber)
        {
            if (string.IsNullOrWhiteSpace(pageNumber))
            {
                return 0;
            }

            int intPageNumber;

            if (int.TryParse(pageNumber.Trim(), out intPageNumber) == false)
            {
                return 0;
            }

            return intPageNumber;
        }

        /// <summary>
        /// Like ExtractPageNumber but for doubles, parsed with the current culture, so the decimal
        /// separator depends on the thread's culture.
        /// </summary>
        private static double ExtractZoomValue(string zoomValue)
        {
            if (string.IsNullOrWhiteSpace(zoomValue))
            {
                return 0.0d;
            }

            double doubleZoomValue;

            if (double.TryParse(zoomValue.Trim(), out doubleZoomValue) == false)
            {
                return 0.0d;
            }

            return doubleZoomValue;
        }

        /// <summary>
        /// Opens a file in the active viewer without a password.
        /// </summary>
        protected bool OpenPdf(string fileName)
        {
            return OpenPdf(fileName, PdfControl, string.Empty);
        }

        /// <summary>
        /// Opens or unlocks a file, then chooses the host content from the viewer's resulting mode.
        /// Returns true only when the viewer reported success.
        /// </summary>
        private bool OpenPdf(string fileName, PdfViewUserControl control, string password)
        {
            // The zoom is captured before opening so it can be restored in Zoom mode.
            var zoom = control.GetZoom();
            var isValid = false;

            // A plain open unless a password prompt is active and a password was entered; in that
            // case ShowPdf is called with the password instead.
            if ((IsRequestingDocumentPassword == false) || string.IsNullOrEmpty(password))
            {
                isValid = control.OpenPdf(fileName);
            }
            else
            {
                isValid = control.ShowPdf(password);

                // After a successful unlock with RemovePasswordSecurity set, the file on disk is
                // rewritten without security and, if that worked, opened again.
                if (isValid && RemovePasswordSecurity)
                {
                    if (RemoveSecurity(fileName))
                        control.OpenPdf(fileName);
                }
            }

            // State is reset on every attempt: bookmarks are cleared, and the invalid,
            // decryption-failed and password flags come from the result and the viewer's mode.
            Bookmarks = Array.Empty<Bookmark>();
            IsInvalidDocument = !isValid;
            IsDecryptingDocumentFailed = (control.CurrentViewMode == PdfViewUserControl.ViewMode.DecryptionFailed);
            IsRequestingDocumentPassword = control.CurrentViewMode == PdfViewUserControl.ViewMode.RequestPassword;

            // The cast maps PdfPageViewMode to the viewer's enum by numeric value, so the two
            // enums must keep matching values.
            control.SetPageViewMode((PDFViewWPF.PageViewMode)PageViewMode);
            control.SetPageBorderVisibility(PageBorderVisibility);

            if (PageViewMode == PdfPageViewMode.Zoom)
            {
                control.SetZoom(zoom);
            }

            if (isValid)
            {
                // Success puts the AnimationView back in place of any placeholder view and
                // repaints its root visual.
                ContentHost.Content = _pdfViewer;
                if (_parentControl.RootVisual != null)
                {
                    _parentControl.RootVisual.InvalidateVisual();
                }

                return true;
            }

            // Password prompt: clears Password and shows a new copy of the template with its root
            // bound to this control.
            if (IsRequestingDocumentPassword && (RequestingDocumentPasswordTemplate != null))
            {
                Password = string.Empty;

                var content = RequestingDocumentPasswordTemplate.LoadContent();
                var contentAsFrameworkElement = content as FrameworkElement;

                if (contentAsFrameworkElement != null)
                {
                    // With no Path, the binding resolves to the nearest PreviewControl above the
                    // template root once it is in the visual tree.
                    var relativeSourceBinding = new Binding
                                                    {
                                                        RelativeSource = new RelativeSource(RelativeSourceMode.FindAncestor)
                                                                            {
                                                                                AncestorLevel = 1,
                                                                                AncestorType = typeof(PreviewControl),
                                                                            }
                                                    };
                    contentAsFrameworkElement.SetBinding(DataContextProperty, relativeSourceBinding);
                }

                ContentHost.Content = content;

                // Placeholder views report a single page so that page navigation stays disabled.
                PageCount = 1;
                CurrentPage = 1;

                UpdateValidActions();
               
                return false;
            }

            if (IsDecryptingDocumentFailed && (DecryptingDocumentFailedTemplate != null))
            {
                // With retry enabled, a message box reports the rejected password, and the file is
                // reopened without a password through the plain open path.
                if (IsRetryDecryptingDocumentEnabled)
                {
                    var title = string.Empty;
                    // Reading the main window title can fail; the title then stays empty and the
                    // second message is shown.
                    try
                    {
                        title = System.Windows.Application.Current.MainWindow.Title;
                    }
                    catch { }

                    // The message text and caption depend on the main window's title.
                    if (title == "Posteingang")
                    {
                        RARuntime.Instance.RAMsgBoxEx("Das Dokument konnte mit dem eingegebenen Passwort nicht entschlüsselt werden.", "Entschlüsselung nicht möglich", System.Windows.Forms.MessageBoxButtons.OK);
                    }
                    else
                    {
                        RARuntime.Instance.RAMsgBoxEx("Das Passwort ist falsch.", title, System.Windows.Forms.MessageBoxButtons.OK);
                    }

                    return OpenPdf(fileName, control, string.Empty);
                }
                
                // With retry disabled, the failure template replaces the viewer.
                ContentHost.Content = DecryptingDocumentFailedTemplate.LoadContent();
                PageCount = 1;
                CurrentPage = 1;

                UpdateValidActions();

                return false;                
            }

            // Any other failure shows InvalidDocumentTemplate when it is set.
            if (InvalidDocumentTemplate != null)
            {
                ContentHost.Content = InvalidDocumentTemplate.LoadContent();
                PageCount = 1;
                CurrentPage = 1;

                UpdateValidActions();

                return false;
            }

            // Without an invalid-document template the viewer stays visible, and only
            // IsInvalidDocument reports the failure.
            ContentHost.Content = _pdfViewer;

            return false;
        }
        /// <summary>
        /// Opens its own PDFDoc on the file, checks the Password property against the standard
        /// security handler, removes security and saves back over the same path with flags 0. A
        /// rejected password returns false without raising an event; an exception raises
        /// PasswordRemovedAndFileSaved with the error flag and returns false.
        /// </summary>
        private bool RemoveSecurity(string fileName)
        {
            try
            {
                // The using block disposes this PDFDoc, which is separate from the viewer's
                // document, once saving is done.
                using (var doc = new PDFDoc(fileName))
                {
                    if (false == doc.InitStdSecurityHandler(Password))
                    {
                        return false;
                    }
                    else
                    {
                        doc.RemoveSecurity();
                        doc.Save(fileName, 0);
                        OnPasswordRemovedAndFileSaved(fileName);
                    }
                }
            }
            catch (Exception ex)
            {
                OnPasswordRemovedAndFileSaved(fileName, ex);

                return false;
            }

            return true;
        }

        /// <summary>
        /// Does nothing without EmptyDocumentTemplate. Otherwise it closes the viewer's file, shows
        /// the template bound to EmptyDocumentDataContext, and reports a single page.
        /// </summary>
        protected void ShowEmptyDocument()
        {
            if (EmptyDocumentTemplate == null)
            {
                return;
            }

            var content = EmptyDocumentTemplate.LoadContent();
            var contentAsFrameworkElement = content as FrameworkElement;

            if (contentAsFrameworkElement != null)
            {
                var relativeSourceBinding = new Binding
                                                {
                                                    Path = new PropertyPath("EmptyDocumentDataContext"),
                                                    RelativeSource = new RelativeSource(RelativeSourceMode.FindAncestor)
                                                                        {
                                                                            AncestorLevel = 1,
                                                                            AncestorType = typeof(PreviewControl),
                                                                        }
                                                };
                contentAsFrameworkElement.SetBinding(DataContextProperty, relativeSourceBinding);
            }
            PdfControl.CloseFile();
            ContentHost.Content = content;

            PageCount = 1;
            CurrentPage = 1;

            UpdateValidActions();
        }
        #endregion

        #region Event invocators

        /// <summary>
        /// Called through the dispatcher from the Bookmarks property callback; subclasses can
        /// override it.
        /// </summary>
        protected virtual void OnBookmarksChanged(IEnumerable<Bookmark> oldValue, IEnumerable<Bookmark> newValue)
        {
            var eventHandler = BookmarksChanged;

            if (eventHandler != null)
            {
                eventHandler(this, new RoutedPropertyChangedEventArgs<IEnumerable<Bookmark>>(oldValue, newValue));
            }
        }

        /// <summary>
        /// Re-raises the viewer's event with this control as sender and the same argument object.
        /// </summary>
        protected virtual void OnSaveModifiedDocument(object sender, SaveModifiedDocumentEventArgs e)
        {
            var eventHandler = SaveModifiedDocument;

            if (eventHandler != null)
            {
                eventHandler(this, e);
            }
        }

        /// <summary>
        /// Re-raises the viewer's receipt stamp event with this control as sender.
        /// </summary>
        protected virtual void OnReceiptStampChanged(object sender, ReceiptStampEventArgs e)
        {
            var eventHandler = ReceiptStampChanged;

            if (eventHandler != null)
            {
                eventHandler(this, e);
            }
        }
        
        /// <summary>
        /// Re-raises the viewer's password request with this control as sender and the same
        /// argument object.
        /// </summary>
        protected virtual void OnRequestPassword(object sender, PasswordEventArgs e)
        {
            var eventHandler = RequestPassword;

            if (eventHandler != null)
            {
                eventHandler(this, e);
            }
        }

        private void OnPasswordRemovedAndFileSaved(string fileName, Exception ex = null)
        {
            // The second DocumentEventArgs argument is true exactly when an exception was passed.
            PasswordRemovedAndFileSaved?.Invoke(this, new DocumentEventArgs(fileName, (ex != null)));
        }

        /// <summary>
        /// Passes the viewer's page change on to the CurrentPageNumberChanged delegate unchanged.
        /// </summary>
        private void OnCurrentPageNumberChanged(PDFViewWPF viewer, int page, int pages)
        {
            var eventHandler = CurrentPageNumberChanged;

            if (eventHandler != null)
            {
                eventHandler(viewer, page, pages);
            }
        }

        /// <summary>
        /// Passes the viewer's set-doc notification on to SetDoc.
        /// </summary>
        private void OnSetDoc(PDFViewWPF viewer)
        {
            var eventHandler = SetDoc;

            if (eventHandler != null)
            {
                eventHandler(viewer);
            }
        }

        /// <summary>
        /// Pushes the viewer's new zoom to all three slots and mirrors it into ZoomFactor, whose
        /// callback then returns because the values match. It then refreshes the Can* properties
        /// and finally raises CurrentZoomChanged.
        /// </summary>
        private void OnCurrentZoomChanged(PDFViewWPF viewer)
        {
            SetZoomValue(viewer.GetZoom());

            ZoomFactor = viewer.Zoom;

            UpdateValidActions();

            var eventHandler = CurrentZoomChanged;

            if (eventHandler != null)
            {
                eventHandler(viewer);
            }
        }
        #endregion
    }
}
