/*
 * Drives a two-step authorization wizard inside a WPF user control. Loading shows a first usage
 * paragraph. The first Next click swaps in a second paragraph and opens AuthorizationUrl through
 * Process.Start; the second shows text from the GetRegistrationResultInfo callback and hands
 * enablement from Next to OK. OK and Cancel both end the dialog through the DialogResult event,
 * differing only in the canceled flag.
 */
using System;
using System.Diagnostics;
using System.Reflection;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Input;
using talrevik.common.dropbox.View.Events;
using talrevik.common.dropbox.View.Events.Args;

namespace talrevik.common.dropbox.View.Controls
{
  public partial class DropboxWizardControl : UserControl
  {
    public DropboxWizardControl()
    {
      InitializeComponent();
      InitializeData();
    }


    #region Event
    public event EventHandler<DialogResultEventArgs> DialogResult;
#endregion
    #region Callbacks

    // Provides a delegate to callback for getting the registration status message
    public RegistrationResultInfoEvent GetRegistrationResultInfo;
    #endregion


    #region Dependency Property

    /// <summary>
    /// Button enablement lives in dependency properties so bindings against this control, its own
    /// DataContext, follow changes; the default of true is overridden for OK in InitializeData.
    /// </summary>
    public static readonly DependencyProperty ButtonOkEnabledProperty =
      DependencyProperty.Register(nameof(ButtonOkEnabled), typeof(bool), typeof(DropboxWizardControl), new PropertyMetadata(true));

    public static readonly DependencyProperty ButtonNextEnabledProperty =
      DependencyProperty.Register(nameof(ButtonNextEnabled), typeof(bool), typeof(DropboxWizardControl), new PropertyMetadata(true));

    #endregion


    #region Properties

    /// <summary>
    /// Must be set by the host before the first Next click, because it starts empty and is passed
    /// to Process.Start on page 0.
    /// </summary>
    public string AuthorizationUrl { get; set; }

    public bool ButtonOkEnabled
    {
      get => (bool)GetValue(ButtonOkEnabledProperty);
      set => SetValue(ButtonOkEnabledProperty, value);
    }

    public bool ButtonNextEnabled
    {
      get => (bool)GetValue(ButtonNextEnabledProperty);
      set => SetValue(ButtonNextEnabledProperty, value);
    }


    #endregion

    #region EventHandlers

    private void UserControl_Loaded(object sender, RoutedEventArgs e)
    {
      Document.Blocks.Add(FindResource("documentUsage1") as Paragraph);
    }

    private void UserControl_PreviewKeyUp(object sender, KeyEventArgs e)
    {
    }


    private void ButtonOk_Click(object sender, RoutedEventArgs e)
    {
      OnDialogResult(false);
    }

    private void ButtonCancel_Click(object sender, RoutedEventArgs e)
    {
      OnDialogResult(true);
    }

    #endregion

    /// <summary>
    /// Only the first Next click advances this from 0 to 1; later clicks repeat the page-1 branch.
    /// </summary>
    private int _page;
    private void ButtonNext_Click(object sender, RoutedEventArgs e)
    {
      switch (_page)
      {
        case 0:
          Document.Blocks.Clear();
          Document.Blocks.Add(FindResource("documentUsage2") as Paragraph);

          ButtonNextEnabled = true;
          ButtonOkEnabled = false;

          Process.Start(AuthorizationUrl);
          _page++;

          break;

        case 1:
          Document.Blocks.Clear();
          var paragraph = new Paragraph();
          // A missing callback yields an empty paragraph instead of failing.
          paragraph.Inlines.Add(new Run(GetRegistrationResultInfo != null ? GetRegistrationResultInfo() : string.Empty));
          Document.Blocks.Add(paragraph);

          ButtonNextEnabled = false;
          ButtonOkEnabled = true;
          break;
      }
    }

    private void InitializeData()
    {
      ButtonOkEnabled = false;
      ButtonNextEnabled = true;
      AuthorizationUrl = string.Empty;

      // Replaces the $$Version$$ token in the text with the executing assembly's product version.
      TextBlockVersion.Text = TextBlockVersion.Text.Replace("$$Version$$",
        FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly().Location).ProductVersion);

      DataContext = this;
    }

    /// <summary>
    /// OK passes false and Cancel passes true; nothing is raised when no handler is attached.
    /// </summary>
    private void OnDialogResult(bool canceled)
    {
      DialogResult?.Invoke(this, new DialogResultEventArgs(canceled));
    }

  }
}
