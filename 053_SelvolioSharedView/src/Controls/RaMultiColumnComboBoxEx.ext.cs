/*
 * Handles the single tick of the select timer started in Loaded: it unsubscribes and stops the
 * timer, focuses the inner text box if the control has focus, selects all of its text and closes
 * the drop-down.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using Infragistics.Controls.Editors;
using Infragistics.Controls.Editors.Primitives;

namespace Selvolio.Shared.View.Controls
{
    public partial class RaMultiColumnComboBoxEx
    {
        private void selectTimer_Tick(object sender, EventArgs e)
        {
            var timer = (System.Windows.Threading.DispatcherTimer)sender;
            timer.Tick -= selectTimer_Tick;
            timer.Stop();
            if (IsFocused)
            {
                _textPresenter.Focus();
            }

            _textPresenter.SelectAll();

            IsDropDownOpen = false;
        }

    }
}
