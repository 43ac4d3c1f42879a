/*
 * Adds a button to a password UltraTextEditor that reveals the masked text while it is held down.
 * InitializePasswordTextBox sets the '•' mask and, if requested, creates the button and adds it to
 * the editor's right-side buttons. The constructor hooks the editor's Enter, Leave and
 * ValueChanged events to Show and Hide. Show makes the button visible only while the editor is
 * focused, non-empty and unlocked, and Hide masks the text again and hides the button on Leave.
 * Pressing the mouse on the button toggles the mask off, and releasing it restores the mask.
 */
using System;

using Infragistics.Win;
using Infragistics.Win.UltraWinEditors;

using System.Drawing;
using System.Windows.Forms;
using SELVOLIO.SA.Core.Common;


namespace SELVOLIO.SA.Core.UI
{
    public class PasswordRevealEditorButton : EditorButton
    {
        #region Fields

        /// <summary>
        /// Starts as the alwaysEnabled argument and is reset to the editor's Focused value each
        /// time Show passes its check. While it is false and the text is non-empty, Show leaves the
        /// button hidden, so text already present when the field is entered cannot be revealed.
        /// </summary>
        private bool _pwTextUnlocked = false;

        #endregion Fields


        #region Constructors

        /// <summary>
        /// Creates an instance of the PasswordRevealEditorButton class.
        /// </summary>
        public PasswordRevealEditorButton()
        {
            // Hidden until Show finds the editor focused and non-empty.
            this.Visible = false;
        }

        /// <summary>
        /// Creates an instance of the PasswordRevealEditorButton class with the specified unique key.
        /// </summary>
        /// <param name="key">A unique identifier assigned to the button.</param>
        public PasswordRevealEditorButton(string key)
            : base(key)
        {
            this.Visible = false;
        }

        /// <summary>
        /// Creates a new instance of the PasswordRevealEditorButton class.
        /// </summary>
        public PasswordRevealEditorButton(string key, UltraTextEditor ultraTextEditor, bool alwaysEnabled)
            : base(key)
        {
            this.Visible = false;

            // Without an editor, no events are hooked, _pwTextUnlocked stays false, and the button
            // stays hidden.
            if (ultraTextEditor != null)
            {
                _pwTextUnlocked = alwaysEnabled;

                // ValueChanged runs Show again, so in a focused, unlocked field the button appears
                // once text is typed and disappears when the field is cleared.
                ultraTextEditor.Enter += (sender, e) => { this.Show(ultraTextEditor); };
                ultraTextEditor.Leave += (sender, e) => { this.Hide(ultraTextEditor); };
                ultraTextEditor.ValueChanged += (sender, e) => { this.Show(ultraTextEditor); };
            }
        }

        #endregion Constructors


        #region Events

        public event EventHandler<MouseEventArgs> MouseDown;
        public event EventHandler<MouseEventArgs> MouseUp;

        #endregion Events


        #region Static

        public static void InitializePasswordTextBox(UltraTextEditor textBox, bool allowPWReveal, bool pwRevealAlwaysEnabled)
        {
            // Show, Hide and OnMouseUp all restore this same character, so it must stay in step
            // with them.
            textBox.PasswordChar = '•';    // HTML equivalent is &#8226;. 

            if (allowPWReveal)
            {
                // The key is derived from the editor's name; for example, "txtPassword" yields
                // "txtPassword_pwreveal".
                PasswordRevealEditorButton btnPWReveal = new PasswordRevealEditorButton(textBox.Name + "_pwreveal", textBox, pwRevealAlwaysEnabled);

                btnPWReveal.ButtonStyle = UIElementButtonStyle.Button3D;
                btnPWReveal.Width = 24;
                btnPWReveal.Appearance.Image = SELVOLIO.SA.Core.UI.Properties.Resources.PasswordReveal_32x32;
                btnPWReveal.Appearance.ImageHAlign = HAlign.Center;
                btnPWReveal.Appearance.ImageVAlign = VAlign.Middle;

                textBox.ButtonsRight.Add(btnPWReveal);
            }
        }

        #endregion Static


        #region EditorButton overrides

        /// <summary>
        /// Reuses the previous UI element when it is of this type and has the same parent;
        /// otherwise it creates a new one. Enabled is copied from the button on every call.
        /// </summary>
        protected override UIElement CreateUIElement(UIElement previousElement, UIElement parentElement)
        {
            PasswordRevealEditorButtonUIElement returnUIElement = previousElement as PasswordRevealEditorButtonUIElement;

            if (returnUIElement == null || returnUIElement.Parent != parentElement)
                returnUIElement = new PasswordRevealEditorButtonUIElement(parentElement);

            returnUIElement.Button = this;

            returnUIElement.Enabled = this.Enabled;
            returnUIElement.AutoScrollEnabled = false;

            return returnUIElement;
        }

        protected virtual void OnMouseDown(MouseEventArgs e)
        {
            if (this.Editor.ElementBeingEdited != null && this.Editor.ElementBeingEdited.Control != null)
            {
                UltraTextEditor pwTextBox = this.Editor.ElementBeingEdited.Control as UltraTextEditor;

                if (pwTextBox != null)
                {
                    // Toggles between the '•' mask and '\0', which switches masking off. OnMouseUp
                    // then forces '•' back, so the text is visible only while the button is
                    // pressed.
                    pwTextBox.PasswordChar = pwTextBox.PasswordChar == '•' ? '\0' : '•';
                }
            }

            if (MouseDown != null)
                MouseDown(this, e);
        }

        protected virtual void OnMouseUp(MouseEventArgs e)
        {
            if (this.Editor.ElementBeingEdited != null && this.Editor.ElementBeingEdited.Control != null)
            {
                UltraTextEditor pwTextBox = this.Editor.ElementBeingEdited.Control as UltraTextEditor;

                if (pwTextBox != null)
                {
                    pwTextBox.PasswordChar = '•';
                }
            }

            if (MouseUp != null)
                MouseUp(this, e);
        }

        /// <summary>
        /// Internal so that code in this assembly can raise the protected OnMouseDown and OnMouseUp
        /// handlers from outside the class.
        /// </summary>
        internal void InvokeMouseDown(MouseEventArgs e)
        {
            this.OnMouseDown(e);
        }

        internal void InvokeMouseUp(MouseEventArgs e)
        {
            this.OnMouseUp(e);
        }
        #endregion EditorButton overrides


        #region Private

        private void Hide(UltraTextEditor pwTextBox)
        {
            // Mask the text and hide the Password Unlock button when
            // the Password TextBox loses the focus. 
            //
            if (pwTextBox != null)
            {
                // _pwTextUnlocked is left unchanged here; Show re-evaluates it on the next Enter
                // or ValueChanged.
                pwTextBox.PasswordChar = '•';
                this.Visible = false;
            }
        }

        private void Show(UltraTextEditor pwTextBox)
        {
            // Only consider the Password Unlock button if the field
            // was empty or is already unlocked. 
            //
            if (pwTextBox != null && (_pwTextUnlocked || string.IsNullOrEmpty(pwTextBox.Text)))
            {
                // Hide the button if the Password TextBox does not 
                // have the focus. Also check for empty text in the
                // TextBox.
                //
                _pwTextUnlocked = pwTextBox.Focused;
                // The button shows only while the editor is focused and non-empty. For example,
                // after the field is cleared the button is hidden even though _pwTextUnlocked may
                // be true.
                this.Visible = pwTextBox.Focused && !string.IsNullOrEmpty(pwTextBox.Text);
            }
        }

        /// <summary>
        /// Returns the right-side button with the given key, or null when none exists.
        /// </summary>
        private EditorButtonBase GetTextBoxRightButton(UltraTextEditor textBox, string buttonKey)
        {
            EditorButtonBase btn = null;

            if (textBox.ButtonsRight.Exists(buttonKey))
                btn = textBox.ButtonsRight[buttonKey];

            return btn;
        }

        #endregion Private
    }
}
