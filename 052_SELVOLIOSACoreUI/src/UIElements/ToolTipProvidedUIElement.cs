/*
 * UI element that acts as its own tooltip item. The constructor registers it as ToolTipItem, so
 * Infragistics asks GetToolTipInfo for the content when the mouse rests on it. It requests only
 * tooltip input and paints no background. The tooltip is built from the delay, title, image and
 * text style of the UltraToolTipManager given at construction, plus the element's own text.
 */
using System.Drawing;
using System.Drawing.Design;
using System.Windows.Forms;
using Infragistics.Win;
using Infragistics.Win.UltraWinToolTip;
using Microsoft.Win32;


namespace SELVOLIO.SA.Core.UI.UIElements
{
    /// <summary>
    /// Implementiert ein UIElement mit einem (erweiterten) Tooltip
    /// </summary>
    public class ToolTipProvidedUIElement : Infragistics.Win.UIElement, Infragistics.Win.IToolTipItem
    {

        /// <summary>
        /// Chains to the full constructor with no tooltip manager and empty text.
        /// </summary>
        public ToolTipProvidedUIElement(Infragistics.Win.UIElement parent) : this(parent, null, "")
        { 
        
        }

        private string _tooltipText = "";
        private UltraToolTipManager _toolTipManager = null;

        public ToolTipProvidedUIElement(Infragistics.Win.UIElement parent, UltraToolTipManager toolTipManager, string tooltipText) : base(parent)
        {
            this.ToolTipItem = this;
            _toolTipManager = toolTipManager;
            _tooltipText = tooltipText;
        }

        /// <summary>
        /// Text shown in the tooltip; it is read each time GetToolTipInfo runs, so a change takes
        /// effect on the next display.
        /// </summary>
        public string TooltipText
        {
            get { return _tooltipText; }
            set { _tooltipText = value; }
        }

        protected override void DrawBackColor(ref Infragistics.Win.UIElementDrawParams drawParams)
        {
            // we don't want to paint a background color here
        }

       /// <summary>
       /// Answers true only for tooltip input; every other input type returns false.
       /// </summary>
       protected override bool WantsInputNotification(Infragistics.Win.UIElementInputType inputType, System.Drawing.Point point)
        {
            switch (inputType)
            {
                case Infragistics.Win.UIElementInputType.ToolTip:
                    return true;

                default:
                    return false;
            }
        }

        #region IToolTipItem Members
        /// <summary>
        /// Fills in the default info passed by the framework and returns that same object, using
        /// Office2007 style and placing the tooltip at the mouse position.
        /// </summary>
        Infragistics.Win.ToolTipInfo IToolTipItem.GetToolTipInfo(System.Drawing.Point mousePosition, 
                                                                 Infragistics.Win.UIElement element,
                                                                 Infragistics.Win.UIElement previousToolTipElement,
                                                                 Infragistics.Win.ToolTipInfo toolTipInfoDefault)
        {
            toolTipInfoDefault.AutoPopDelay = this._toolTipManager.AutoPopDelay;
            toolTipInfoDefault.DisplayStyle = Infragistics.Win.ToolTipDisplayStyle.Office2007;
            toolTipInfoDefault.Location = mousePosition;
            toolTipInfoDefault.Title = this._toolTipManager.ToolTipTitle;
            toolTipInfoDefault.ToolTipImage = this._toolTipManager.ToolTipImage;
            toolTipInfoDefault.ToolTipText = _tooltipText;
            toolTipInfoDefault.ToolTipTextStyle = this._toolTipManager.ToolTipTextStyle;
            return toolTipInfoDefault;
        }
        #endregion

    }
}
