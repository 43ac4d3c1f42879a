namespace SELVOLIO.SA.Core.UI.CreationFilter {
    using Infragistics.Win;


    /// <summary>
    ///        Filter to rotate the text label within usEditLabeledControl.
    /// </summary>
    public class AngleLabelCreationFilter : IUIElementCreationFilter {
        /// <summary>
        /// Applied to elements as their children are created.
        /// </summary>
        private int _angle = 0;

        /// <summary>
        ///        Initializes a new instance of the <see cref="AngleLabelCreationFilter"/> class.
        /// </summary>
        /// <param name="angle">The angle.</param>
        public AngleLabelCreationFilter(int angle) {
            _angle = angle;
        }

        /// <summary>
        ///        Gets or sets the angle.
        /// </summary>
        /// <value>
        ///        The angle.
        /// </value>
        public int Angle {
            get {
                return _angle;
            }
            set {
                // A new value reaches only elements created afterwards, because it is copied in
                // during child creation.
                _angle = value;
            }
        }

        /// <summary>
        ///        Filter UI element creation.
        /// </summary>
        /// <param name="parent">UIElement containing label.</param>
        public virtual bool BeforeCreateChildElements(UIElement parent) {
            // Only ImageAndTextUIElementEx parents get the angle; every other element passes
            // through unchanged.
            ImageAndTextUIElementEx imageAndTextUIElementEx = parent as ImageAndTextUIElementEx;
            if (imageAndTextUIElementEx != null) {
                imageAndTextUIElementEx.Angle = this._angle;
            }
            // Returning false lets the control still create its default child elements.
            return false;
        }

        /// <summary>
        ///        Adds additional user elements after this element's child elements are created.
        /// </summary>
        /// <param name="parent">UIElement to process creation for.</param>
        public virtual void AfterCreateChildElements(UIElement parent) {
        }
    }
}
