/*
 * Extends ControlPresentation with bindable PresentationMode and Text dependency properties.
 * Whenever either changes, the visibility flags are recomputed through the two-argument Update.
 * They are also computed once at construction, so the flags match the defaults before any value is
 * set.
 */
using System;
using System.Windows;

namespace Selvolio.Shared.View.ControlPresentation
{
    public class ControlPresentationEx : ControlPresentation
    {
        /// <summary>
        /// The default comes from the runtime setting and is evaluated once, when the class is
        /// first initialised, so later setting changes don't alter it.
        /// </summary>
        public static readonly DependencyProperty ControlPresentationModeProperty =
            DependencyProperty.Register(
                "PresentationMode", 
                typeof(ControlPresentationMode),
                typeof(ControlPresentationEx),
                new PropertyMetadata(GetControlPresentationModeSetting(), OnControlPresentationModeChanged)
            );

        public static readonly DependencyProperty TextProperty =
            DependencyProperty.Register(
                nameof(Text),
                typeof(string),
                typeof(ControlPresentationEx),
                new PropertyMetadata(string.Empty, OnTextChanged)
            );

        /// <summary>
        /// Needed because default values raise no change callback; without this call the flags
        /// would stay false until the mode or text first changes.
        /// </summary>
        public ControlPresentationEx()
        {
            UpdateVisibilities(this);
        }
        
        public ControlPresentationMode ControlPresentationMode
        {
            get => (ControlPresentationMode) GetValue(ControlPresentationModeProperty);
            set => SetValue(ControlPresentationModeProperty, value);
        }

        private static void OnControlPresentationModeChanged(DependencyObject dependencyObject, DependencyPropertyChangedEventArgs dependencyPropertyChangedEventArgs)
        {
            UpdateVisibilities(dependencyObject);
        }

        public string Text
        {
            get => (string)GetValue(TextProperty);
            set => SetValue(TextProperty, value);
        }

        private static void OnTextChanged(DependencyObject dependencyObject, DependencyPropertyChangedEventArgs dependencyPropertyChangedEventArgs)
        {
            UpdateVisibilities(dependencyObject);
        }

        /// <summary>
        /// Objects of other types are ignored, and exceptions are logged to the console.
        /// </summary>
        private static void UpdateVisibilities(DependencyObject dependencyObject)
        {
            try
            {
                if (dependencyObject is ControlPresentationEx controlPresentationEx)
                {
                    controlPresentationEx.Update(
                        controlPresentationEx.ControlPresentationMode,
                        controlPresentationEx.Text
                    );
                }
            }
            catch (Exception e)
            {
                Console.WriteLine(e);
            }
        }
    }
}
