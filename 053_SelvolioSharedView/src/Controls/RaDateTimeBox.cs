/*
 * Extends the Infragistics date-time editor in three ways. A Type property picks the input mask
 * and which spin and drop-down buttons show. A static day style selector is switched by
 * ShowHolidays. InteractionType is taken over from an enclosing RaWindow. The constructor applies
 * the default Date layout and hooks DropDownOpened, whose handler makes the calendar close the
 * drop-down once dates are selected. OnApplyTemplate then binds InteractionType one way to the
 * window, when FrameworkElementExtension.GetParent returns one.
 */
using System;
using System.Diagnostics;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Markup;
using System.Windows.Threading;
using Infragistics;
using Infragistics.Controls.Editors;
using Infragistics.Windows;
using Infragistics.Windows.Editors;
using Binding = System.Windows.Data.Binding;
using DropDownButtonDisplayMode = Infragistics.Controls.Editors.DropDownButtonDisplayMode;
using SpinButtonDisplayMode = Infragistics.Controls.Editors.SpinButtonDisplayMode;
using XamMonthCalendar = Infragistics.Windows.Editors.XamMonthCalendar;
using System.Windows.Data;
using Process = System.Diagnostics.Process;
using System.Windows.Input;
using Infragistics.Windows.Editors.Resources;
using Selvolio.Shared.View.Extensions;
using Selvolio.Shared.View.Types;

namespace Selvolio.Shared.View.Controls
{
    public class RaDateTimeBox : XamDateTimeInput
    {
        /// <summary>
        /// Defaults to Date; OnTypePropertyChanged reapplies the mask and buttons on each later
        /// change.
        /// </summary>
        public static readonly DependencyProperty TypeProperty =
            DependencyProperty.Register(
                nameof(Type), typeof(RaDateTimeBoxType), typeof(RaDateTimeBox),
                new PropertyMetadata(RaDateTimeBoxType.Date, OnTypePropertyChanged));

        public static readonly DependencyProperty ShowHolidaysProperty =
            DependencyProperty.Register(
                nameof(ShowHolidays), typeof(bool), typeof(RaDateTimeBox), new PropertyMetadata(false, OnHolidayPropertyChanged));

        public static readonly DependencyProperty InteractionTypeProperty =
            DependencyProperty.Register(
                nameof(InteractionType), typeof(InteractionType), typeof(RaDateTimeBox), new PropertyMetadata(Types.InteractionType.Mouse));


        static RaDateTimeBox()
        {
            DefaultStyleKeyProperty.OverrideMetadata(typeof(RaDateTimeBox),
                new FrameworkPropertyMetadata(typeof(RaDateTimeBox)));
        }

        public RaDateTimeBoxType Type
        {
            get
            {
                return (RaDateTimeBoxType)GetValue(TypeProperty);
            }
            set
            {
                SetValue(TypeProperty, value);
            }
        }

        static void OnTypePropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            ((RaDateTimeBox)d).OnTypeChanged();
        }

        /// <summary>
        /// Maps Type to editor settings. Date gives the mask dd.mm.yyyy with no spin buttons. Time
        /// gives hh:mm and DateTime gives both parts, each with spin buttons. The drop-down button
        /// shows in every case. A value outside the three cases leaves the current settings as they
        /// are.
        /// </summary>
        void OnTypeChanged()
        {
            switch (Type)
            {
                case RaDateTimeBoxType.Date:
                    Mask = "dd.mm.yyyy";
                    DropDownButtonDisplayMode = DropDownButtonDisplayMode.Always;
                    SpinButtonDisplayMode = SpinButtonDisplayMode.Never;
                    break;
                case RaDateTimeBoxType.Time:
                    Mask = "hh:mm";
                    DropDownButtonDisplayMode = DropDownButtonDisplayMode.Always;
                    SpinButtonDisplayMode = SpinButtonDisplayMode.Always;
                    break;
                case RaDateTimeBoxType.DateTime:
                    Mask = "dd.mm.yyyy hh:mm";
                    DropDownButtonDisplayMode = DropDownButtonDisplayMode.Always;
                    SpinButtonDisplayMode = SpinButtonDisplayMode.Always;
                    break;
            }
        }

        private RaWindow RaWindow { get; set; }

        /// <summary>
        /// Static, so one selector is shared by all instances, and the last ShowHolidays change on
        /// any instance decides its value.
        /// </summary>
        public static CalendarDayStyleSelector DayStyleSelector { get; set; }
     
        public bool ShowHolidays
        {
            get
            {
                return (bool)GetValue(ShowHolidaysProperty);
            }
            set
            {
                SetValue(ShowHolidaysProperty, value);
            }
        }

        /// <summary>
        /// Creates a fresh selector when the new value is true and sets it to null otherwise, so
        /// turning ShowHolidays off on any box clears the selector for every box.
        /// </summary>
        static void OnHolidayPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            if ((bool) e.NewValue && e.NewValue != e.OldValue)
            {
                DayStyleSelector = new CalendarDayStyleSelector();
            }
            else
            {
                DayStyleSelector = null;
            }
        }

        #region InteractionType

        public InteractionType InteractionType
        {
            get => (InteractionType) GetValue(InteractionTypeProperty);
            set => SetValue(InteractionTypeProperty, value);
        }
        #endregion
        public RaDateTimeBox()
        {
            // The property-changed callback does not run for a property's default value, so the
            // Date mask and buttons are applied here explicitly.
            OnTypeChanged();

            DropDownOpened += RaDateTimeBox_DropDownOpened;

            // Registers the caption string for the calendar's today button, where {0:dd/MM/yyyy}
            // formats the date passed in; this runs again on each construction.
            Customizer.SetCustomizedString("TodayButtonCaption","Heute: {0:dd/MM/yyyy}");
        }

        private void RaDateTimeBox_DropDownOpened(object sender, EventArgs e)
        {
            if (sender is RaDateTimeBox raDateTimeBox)
            {
                // PART_Calendar is looked up in this control's template; without it no
                // close-on-select handler is attached.
                if (this.GetTemplateChild("PART_Calendar") is XamMonthCalendar xamMonthCalendar)
                {
                    // Closing the drop-down on selection lets a single click on a day finish the
                    // pick.
                    xamMonthCalendar.SelectedDatesChanged += (o, args) => { raDateTimeBox.IsDropDownOpen = false; };
                }
            }
        }


        public override void OnApplyTemplate()
        {
            base.OnApplyTemplate();

            RaWindow = FrameworkElementExtension.GetParent<RaWindow>(this);
            if (RaWindow != null)
            {
                // A OneWay binding lets the window's InteractionType flow into this control but
                // not back; without a RaWindow the property keeps its own value, by default Mouse.
                this.SetBinding(InteractionTypeProperty, new Binding()
                {
                    Source = RaWindow,
                    Path = new PropertyPath("InteractionType"),
                    Mode = BindingMode.OneWay
                });
            }

        }
    }
}
