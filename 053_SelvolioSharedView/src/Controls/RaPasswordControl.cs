/*
 * Password input that keeps a bindable Password property in step with an inner PasswordBox, and
 * shows the password as plain text in a keyboard-locked text box while the reveal button is held.
 * OnApplyTemplate wires the three template parts and copies Password into the box. Edits in the
 * box flow back through PasswordChanged, and outside Password changes are written into the box
 * only when they differ. Revealing needs IsPasswordAsPlainTextVisibleAllowed, which is clamped by
 * PasswordRevealMode and re-enabled when the box is emptied or fully selected before a key. Caret
 * and selection are read and set through non-public PasswordBox members by reflection.
 */
using System;
using System.Linq;
using System.Reflection;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Input;
using Selvolio.Shared.View.Extensions;
using Selvolio.Shared.View.Enums;

namespace Selvolio.Shared.View.Controls
{
    [TemplatePart(Name = PartPasswordBox, Type = typeof(PasswordBox))]
    [TemplatePart(Name = PartPasswordTextBox, Type = typeof(RaTextBox))]
    [TemplatePart(Name = PartPasswordRevealButton, Type = typeof(RaButton))]
    public class RaPasswordControl : Control
    {
        #region Private members

        private const string PartPasswordBox = "PART_PasswordBox";
        private const string PartPasswordTextBox = "PART_PasswordTextBox";
        private const string PartPasswordRevealButton = "PART_PasswordRevealButton";

        /// <summary>
        /// True only during the Focus call inside SetCursor; while set, the password box's
        /// LostFocus handler marks the event handled.
        /// </summary>
        private bool _suppressLostFocus;

        private PasswordBox _passwordBox = null;
        private RaTextBox _passwordTextBox = null;
        private RaButton _passwordRevealButton = null;

        #endregion

        #region Dependency properties

        /// <summary>
        /// Binds two-way by default, so a binding writes the box's text back to its source without
        /// an explicit Mode.
        /// </summary>
        public static readonly DependencyProperty PasswordProperty =
            DependencyProperty.Register("Password", typeof(string), typeof(RaPasswordControl),
            new FrameworkPropertyMetadata(string.Empty, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, Password_PropertyChanged));

        public string Password
        {
            get { return (string)GetValue(PasswordProperty); }
            set { SetValue(PasswordProperty, value); }
        }

        /// <summary>
        /// The equality test breaks a loop: PasswordChanged sets this property, and writing the
        /// same value back into the box would raise PasswordChanged again. Before the template is
        /// applied, _passwordBox is null; the value is kept and then copied in by OnApplyTemplate.
        /// </summary>
        private static void Password_PropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var control = d as RaPasswordControl;
            var newPassword = e.NewValue as string;

            if (control == null)
                return;

            if (control._passwordBox != null
                && !object.Equals(control._passwordBox.Password, newPassword))
            {
                control._passwordBox.Password = newPassword;
            }
        }

        public static readonly DependencyProperty PasswordCharProperty =
            DependencyProperty.Register("PasswordChar", typeof(char), typeof(RaPasswordControl), new PropertyMetadata('●'));

        public char PasswordChar
        {
            get { return (char)GetValue(PasswordCharProperty); }
            set { SetValue(PasswordCharProperty, value); }
        }

        /// <summary>
        /// Also used as the new reveal permission whenever the box is emptied, or fully selected
        /// before a key press.
        /// </summary>
        public static readonly DependencyProperty IsEyeToShowPasswortVisibleProperty =
            DependencyProperty.Register("IsEyeToShowPasswortVisible", typeof(bool), typeof(RaPasswordControl), new PropertyMetadata(true));

        public bool IsEyeToShowPasswortVisible
        {
            get { return (bool)GetValue(IsEyeToShowPasswortVisibleProperty); }
            set { SetValue(IsEyeToShowPasswortVisibleProperty, value); }
        }

        /// <summary>
        /// Set true by the reveal button's mouse-down and false by its mouse-up, and only while
        /// revealing is allowed.
        /// </summary>
        internal static readonly DependencyProperty IsPasswordAsPlainTextVisibleProperty =
            DependencyProperty.Register("IsPasswordAsPlainTextVisible", typeof(bool), typeof(RaPasswordControl),
            new PropertyMetadata(false, IsPasswordAsPlainTextVisible_Changed));

        internal bool IsPasswordAsPlainTextVisible
        {
            get { return (bool)GetValue(IsPasswordAsPlainTextVisibleProperty); }
            set { SetValue(IsPasswordAsPlainTextVisibleProperty, value); }
        }

        /// <summary>
        /// Becoming true queues three steps on the dispatcher: focus the plain text box, copy the
        /// password box's horizontal scroll offset to it, and place its caret at the password box's
        /// selection start. The revealed text then lines up with where the user was. Becoming false
        /// does nothing here; the mouse-up handler refocuses the password box.
        /// </summary>
        private static void IsPasswordAsPlainTextVisible_Changed(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var instance = d as RaPasswordControl;
            var flag = (bool)e.NewValue;

            if (instance == null) return;

            if (instance._passwordTextBox != null &&
                flag)
            {
                instance.Dispatcher.BeginInvoke(new Action(() =>
                {
                    instance._passwordTextBox.Focus();

                    var passwordBoxScrollViewer = instance._passwordBox.FindVisualChild<ScrollViewer>();
                    var passwordTextBoxScrollViewer = instance._passwordTextBox.FindVisualChild<ScrollViewer>();
                    passwordTextBoxScrollViewer.ScrollToHorizontalOffset(passwordBoxScrollViewer.ContentHorizontalOffset);

                    instance.SetCursor(instance._passwordTextBox,
                        instance.GetSelectionStart(instance._passwordBox), 0);

                }));
            }
        }

        /// <summary>
        /// Setting Always turns reveal permission on at once. Never takes effect the next time the
        /// permission is set, through its callback.
        /// </summary>
        public static readonly DependencyProperty PasswordRevealModeProperty = DependencyProperty.Register("PasswordRevealMode",
            typeof(PasswordRevealMode), typeof(RaPasswordControl), new PropertyMetadata(PasswordRevealMode.Automatic, (d, e) =>
                {
                    var control = d as RaPasswordControl;
                    var mode = (PasswordRevealMode)e.NewValue;

                    if (control != null && mode == PasswordRevealMode.Always)
                    {
                        control.IsPasswordAsPlainTextVisibleAllowed = true;
                    }
                }));

        public PasswordRevealMode PasswordRevealMode
        {
            get { return (PasswordRevealMode)GetValue(PasswordRevealModeProperty); }
            set { SetValue(PasswordRevealModeProperty, value); }
        }

        /// <summary>
        /// The callback clamps the value to the mode: Always gives true, Never gives false, and any
        /// other mode keeps the new value. Setting the property inside its own callback re-enters
        /// once with the clamped value, which then matches and stops.
        /// </summary>
        internal static readonly DependencyProperty IsPasswordAsPlainTextVisibleAllowedProperty =
            DependencyProperty.Register("IsPasswordAsPlainTextVisibleAllowed", typeof(bool), typeof(RaPasswordControl),
            new PropertyMetadata(false, (d, e) =>
                {
                    var control = d as RaPasswordControl;
                    var newValue = (bool)e.NewValue;

                    if (control != null)
                    {
                        control.IsPasswordAsPlainTextVisibleAllowed = control.PasswordRevealMode == PasswordRevealMode.Always ||
                            (control.PasswordRevealMode != PasswordRevealMode.Never && newValue);
                    }
                }));

        internal bool IsPasswordAsPlainTextVisibleAllowed
        {
            get { return (bool)GetValue(IsPasswordAsPlainTextVisibleAllowedProperty); }
            set { SetValue(IsPasswordAsPlainTextVisibleAllowedProperty, value); }
        }

        #endregion

        static RaPasswordControl()
        {
            DefaultStyleKeyProperty.OverrideMetadata(typeof(RaPasswordControl), new FrameworkPropertyMetadata(typeof(RaPasswordControl)));
        }

        /// <summary>
        /// Each part is optional; a missing part leaves its field null and its handlers unwired.
        /// Copying Password into the box covers values set before the template was applied.
        /// </summary>
        public override void OnApplyTemplate()
        {
            base.OnApplyTemplate();

            _passwordBox = GetTemplateChild(PartPasswordBox) as PasswordBox;
            if (_passwordBox != null)
            {
                _passwordBox.GotFocus += _passwordBox_GotFocus;
                _passwordBox.LostFocus += _passwordBox_LostFocus;
                _passwordBox.PasswordChanged += _passwordBox_PasswordChanged;
                _passwordBox.PreviewKeyDown += _passwordBox_PreviewKeyDown;

                _passwordBox.Password = this.Password;
            }

            _passwordTextBox = GetTemplateChild(PartPasswordTextBox) as RaTextBox;
            if (_passwordTextBox != null)
            {
                _passwordTextBox.PreviewKeyDown += _passwordTextBox_PreviewKeyDown;
            }

            _passwordRevealButton = GetTemplateChild(PartPasswordRevealButton) as RaButton;
            if (_passwordRevealButton != null)
            {
                _passwordRevealButton.PreviewMouseDown += _passwordRevealButton_PreviewMouseDown;
                _passwordRevealButton.PreviewMouseUp += _passwordRevealButton_PreviewMouseUp;
            }
        }

        /// <summary>
        /// Moves focus from the control itself to the inner box and marks the event handled, so it
        /// goes no further.
        /// </summary>
        protected override void OnGotFocus(RoutedEventArgs e)
        {
            base.OnGotFocus(e);

            if (_passwordBox != null)
            {
                _passwordBox.Focus();
                e.Handled = true;
            }
        }

        /// <summary>
        /// On entry with the caret at 0 and nothing selected, moves the caret to the end. Example:
        /// "abcd" reached by Tab gets Select(4, 0). Because the reflection helpers return 0 on
        /// failure, a failed read also leads to the end.
        /// </summary>
        private void _passwordBox_GotFocus(object sender, RoutedEventArgs e)
        {
            if (GetSelectionStart(_passwordBox) == 0 && GetSelectionLength(_passwordBox) == 0)
            {
                SetCursor(_passwordBox);
            }
        }

        private void _passwordBox_LostFocus(object sender, RoutedEventArgs e)
        {
            if (_suppressLostFocus)
                e.Handled = true;
        }

        /// <summary>
        /// Pushes the box's text into Password; Password_PropertyChanged then sees equal values and
        /// leaves the box alone. An empty box resets reveal permission from
        /// IsEyeToShowPasswortVisible, still subject to the mode clamp.
        /// </summary>
        private void _passwordBox_PasswordChanged(object sender, RoutedEventArgs e)
        {
            var passwordBox = sender as PasswordBox;

            if (passwordBox == null)
                return;

            var password = passwordBox.Password;

            SetValue(PasswordProperty, password);

            if (string.IsNullOrEmpty(password))
            {
                this.IsPasswordAsPlainTextVisibleAllowed = this.IsEyeToShowPasswortVisible;
            }
        }

        private void _passwordBox_PreviewKeyDown(object sender, KeyEventArgs e)
        {
            int selectedTextLength = this.GetSelectionLength(_passwordBox);
            // When the selection covers the whole password, or the password is empty and nothing
            // is selected, the coming key replaces everything, so reveal permission is reset as
            // for an empty box. Example: "abc" with all three characters selected gives 3 == 3. A
            // null Password makes the lifted comparison false.
            if (selectedTextLength == Password?.Length)
            {
                this.IsPasswordAsPlainTextVisibleAllowed = this.IsEyeToShowPasswortVisible;
            }
        }

        private void _passwordTextBox_PreviewKeyDown(object sender, KeyEventArgs e)
        {
            // Every key is swallowed, so the plain-text view cannot be edited from the keyboard.
            e.Handled = true;
        }

        /// <summary>
        /// The reveal lasts only while the button is held: mouse-down shows the text, and mouse-up
        /// hides it and refocuses the password box.
        /// </summary>
        private void _passwordRevealButton_PreviewMouseDown(object sender, MouseButtonEventArgs e)
        {
            if (this.IsPasswordAsPlainTextVisibleAllowed)
            {
                this.IsPasswordAsPlainTextVisible = true;
            }
        }

        private void _passwordRevealButton_PreviewMouseUp(object sender, MouseButtonEventArgs e)
        {
            if (this.IsPasswordAsPlainTextVisibleAllowed)
            {
                this.IsPasswordAsPlainTextVisible = false;

                _passwordBox.Focus();
            }
        }

        #region Helpers

        /// <summary>
        /// Reads the password box's non-public Selection through reflection and returns the length
        /// of its text. Any failure, including a missing member, yields 0.
        /// </summary>
        private int GetSelectionLength(PasswordBox passwordBox)
        {
            int selectionLength = 0;

            try
            {
                selectionLength = ((TextSelection)(_passwordBox.GetType().GetProperty("Selection", BindingFlags.Instance | BindingFlags.NonPublic).GetMethod.Invoke(_passwordBox, null))).Text.Length;
            }
            catch { }

            return selectionLength;
        }

        /// <summary>
        /// Follows Selection, then ITextRange.Start, then the non-public Offset, all by reflection,
        /// to get the selection's start offset; any failure yields 0.
        /// </summary>
        private int GetSelectionStart(PasswordBox passwordBox)
        {
            int selectionStart = 0;

            try
            {
                var selection = ((TextSelection)(_passwordBox.GetType().GetProperty("Selection", BindingFlags.Instance | BindingFlags.NonPublic).GetMethod.Invoke(_passwordBox, null)));
                var start = selection.GetType().GetInterface("System.Windows.Documents.ITextRange").GetProperty("Start").GetMethod.Invoke(selection, null);
                selectionStart = (int)start.GetType().GetProperty("Offset", BindingFlags.NonPublic | BindingFlags.Instance).GetMethod.Invoke(start, null);
            }
            catch { }

            return selectionStart;
        }

        /// <summary>
        /// _suppressLostFocus covers the Focus call, so a LostFocus that bubbles from the box
        /// during it is marked handled. The caret is then put after the last character.
        /// </summary>
        private void SetCursor(PasswordBox passwordBox)
        {
            _suppressLostFocus = true;
            passwordBox.Focus();
            _suppressLostFocus = false;

            this.SetCursor(passwordBox, passwordBox.Password.Length, 0);
        }

        private void SetCursor(PasswordBox passwordBox, int start, int length)
        {
            // PasswordBox has no public Select, so the non-public method is invoked by reflection
            // with start and length.
            passwordBox.GetType().GetMethod("Select", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(passwordBox, new object[] { start, length });
        }

        /// <summary>
        /// TextBox counterpart of the password overload: the same focus guard, then the caret at
        /// the end through the public Select.
        /// </summary>
        private void SetCursor(TextBox textBox)
        {
            _suppressLostFocus = true;
            textBox.Focus();
            _suppressLostFocus = false;

            this.SetCursor(textBox, textBox.Text.Length, 0);
        }

        private void SetCursor(TextBox textBox, int start, int length)
        {
            textBox.Select(start, length);
        }

        #endregion
    }
}
