/*
 * Decides which parts of a control's presentation should be visible: the image, the text, and a
 * spacer between them. The three flags are published through INotifyPropertyChanged so views can
 * bind to them. A static helper reads the configured presentation mode from RARuntime settings.
 * The two Update overloads turn a mode plus the current text, and optionally an image, into the
 * three flags. Each setter raises PropertyChanged only when its value actually changes.
 */
using System;
using System.ComponentModel;
using System.Runtime.CompilerServices;
using System.Windows;
using System.Windows.Media;
using galvolin.common.ramain;

namespace Selvolio.Shared.View.ControlPresentation
{
    // ReSharper disable once UnusedMember.Global
    public enum ControlPresentationMode
    {
        /// <summary>
        /// The two-argument Update treats Undefined like Icon: image shown, text hidden.
        /// </summary>
        Undefined,
        Icon,
        Text,
        IconAndText,
    }

    public class ControlPresentation : DependencyObject, INotifyPropertyChanged
    {
        #region Fields

        private bool isImageVisible;

        private bool isTextVisible;

        private bool isSpacerVisible;
        #endregion Fields

        #region Methods
        /// <summary>
        /// Falls back to Icon when no rule matches or when reading the settings throws. Any
        /// exception is written to the console and not rethrown.
        /// </summary>
        internal static ControlPresentationMode GetControlPresentationModeSetting()
        {
            var result = ControlPresentationMode.Icon;

            try
            {
                //USETEXTONLYMENUBARITEMS
                if (RARuntime.Instance.get_RADat(CRaspeSkins.USETEXTONLYMENUBARITEMS_VARNUM).Contains("#11791"))
                {
                    // A value is used only if Enum.TryParse accepts it and it names a defined
                    // member. For example "IconAndText" is taken, while "7" parses but fails
                    // IsDefined, so the result stays Icon.
                    if (Enum.TryParse(RARuntime.Instance.get_RADat(CRaspeSkins.MENUBARITEMS_PRESENTATION_VARNUM), out ControlPresentationMode resultEnum))
                        if (Enum.IsDefined(typeof(ControlPresentationMode), resultEnum))
                            result = resultEnum;
                }
                else if (RARuntime.Instance.get_RADat(CRaspeSkins.MENUBARITEMS_DISPLAYOPTIONS_VARNUM).Contains("I"))
                {
                    // Reached only when the marker check fails and the display-options value
                    // contains "I".
                    result = ControlPresentationMode.Text;
                }
            }
            catch (Exception e)
            {
                Console.WriteLine(e);
            }

            return result;
        }

        #endregion Methods

        #region Properties
        public bool IsImageVisible
        {
            get { return isImageVisible; }
            protected set
            {
                if (isImageVisible != value)
                {
                    isImageVisible = value;
                    RaisePropertyChanged(nameof(IsImageVisible));
                }
            }
        }

        public bool IsTextVisible
        {
            get { return isTextVisible; }
            protected set
            {
                if (isTextVisible != value)
                {
                    isTextVisible = value;
                    RaisePropertyChanged(nameof(IsTextVisible));
                }
            }
        }

        public bool IsSpacerVisible
        {
            get { return isSpacerVisible; }
            protected set
            {
                if (isSpacerVisible != value)
                {
                    isSpacerVisible = value;
                    RaisePropertyChanged(nameof(IsSpacerVisible));
                }
            }
        }

        /// <summary>
        /// Examples: (Text, "Save") hides the image and shows the text. (Text, "") shows the image
        /// because the text is blank, and shows no spacer. (IconAndText, "Save") shows all three.
        /// The spacer must be computed last because it reads the two flags set just before it.
        /// </summary>
        public void Update(ControlPresentationMode controlPresentationMode, string text)
        {
            try
            {
                IsImageVisible = controlPresentationMode != ControlPresentationMode.Text || string.IsNullOrWhiteSpace(text);
                IsTextVisible = controlPresentationMode == ControlPresentationMode.Text || controlPresentationMode == ControlPresentationMode.IconAndText;
                IsSpacerVisible = IsImageVisible && IsTextVisible && !string.IsNullOrEmpty(text);
            }
            catch (Exception e)
            {
                Console.WriteLine(e);
            }
        }

        /// <summary>
        /// With no image source the image is hidden and the text is always shown. Otherwise text is
        /// shown only for Text or IconAndText, so (Icon, "Save", img) shows only the image.
        /// </summary>
        public void Update(ControlPresentationMode controlPresentationMode, string text, ImageSource imageSource)
        {
            try
            {
                IsImageVisible = imageSource != null && (controlPresentationMode != ControlPresentationMode.Text || string.IsNullOrWhiteSpace(text));
                IsTextVisible = !IsImageVisible || (controlPresentationMode == ControlPresentationMode.Text || controlPresentationMode == ControlPresentationMode.IconAndText);
                IsSpacerVisible = IsImageVisible && IsTextVisible && !string.IsNullOrEmpty(text);
            }
            catch (Exception e)
            {
                Console.WriteLine(e);
            }
        }

        #endregion Properties

        #region PropertyChanged

        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Copying the delegate to a local first means a handler removed between the null check and
        /// the call cannot cause a null invocation.
        /// </summary>
        protected virtual void RaisePropertyChanged([CallerMemberName] string propertyName = null)
        {
            PropertyChangedEventHandler handler = PropertyChanged;
            if (handler != null)
            {
                handler(this, new PropertyChangedEventArgs(propertyName));
            }
        }

        #endregion PropertyChanged
    }
}
