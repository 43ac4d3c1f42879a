using System;
using System.Diagnostics;
using System.Linq;
using System.Xml.Serialization;
using SELVOLIO.SA.Central;
using SELVOLIO.SA.Core;
using galvolin;

namespace SELVOLIO.Central
{
    /// <summary>
    /// Class for holding some parameters for IT appointments.
    /// </summary>
    [DebuggerDisplay("{StartDateTime} - {EndDateTime} ({Aktennummer})")]
    public class RMCalendarAppointmentInfo
    {
        /// <summary>
        /// The (global) appointment ID.
        /// </summary>
        public string ID { get; set; }

        /// <summary>
        /// The appointment start date and time.
        /// </summary>
        public DateTime StartDateTime { get; set; }

        /// <summary>
        /// The appointment end date and time.
        /// </summary>
        public DateTime EndDateTime { get; set; }

        /// <summary>
        /// The file number (or hand file number) of an linked RM file.
        /// </summary>
        public string Aktennummer { get; set; }

        /// <summary>
        /// The files short name (or hand file short name) of an  linked RM file.
        /// </summary>
        public string Aktenkurzbezeichnung { get; set; }

        /// <summary>
        /// The (long) name of the pool the appointment is stored in - or which holds the linked file.
        /// </summary>
        public string PoolName { get; set; }

        /// <summary>
        /// The short cut of the pool the appointment is stored in - or which holds the linked file.
        /// </summary>
        public string PoolShortcut { get; set; }

        /// <summary>
        /// The appointment subject (or short description).
        /// </summary>
        public string Subject { get; set; }

        /// <summary>
        /// The appointment summary.
        /// </summary>
        public string Summary { get; set; }

        /// <summary>
        /// The appointment location (or room)
        /// </summary>
        public string Location { get; set; }

        /// <summary>
        /// Is the appointment an allday appointment.
        /// </summary>
        public bool IsAlldayEvent { get; set; }

        /// <summary>
        /// The appointment revision/sequence/version number.
        /// </summary>
        public int Revision { get; set; }

        /// <summary>
        /// Is it a court date/appointment.
        /// </summary>
        public bool IsGerichtstermin { get; set; }

        /// <summary>
        /// Does the is required to attend the appointment.
        /// </summary>
        public bool IsPresenceRequired { get; set; }

        /// <summary>
        /// The courts name.
        /// </summary>
        public string Gericht { get; set; }

        /// <summary>
        /// The courts file number.
        /// </summary>
        public string Aktenzeichen { get; set; }

        /// <summary>
        /// The addressees office room.
        /// </summary>
        public string Room { get; set; }

        /// <summary>
        /// (Nullable) The original appointment start date and time. To be used for recurring appointment when there is a start date change.
        /// </summary>
        public DateTime? OriginalStartDateTime { get; set; }

        /// <summary>
        /// The appointment status.
        /// </summary>
        public string Status { get; set; }

        /// <summary>
        /// The appointment busy status.
        /// </summary>
        public string BusyStatus { get; set; }

        /// <summary>
        /// if the appointment is a recurring appointment occurence this is the global ID of this recurring appointment.
        /// </summary>
        public string RecurrenceRootUid { get; set; }

        /// <summary>
        /// The categories assigned to the appointment (from RM Client). Categories are separated by a ";"
        /// </summary>
        public string Categories { get; set; }

        /// <summary>
        /// The notes content of this appointment.
        /// </summary>
        public string Notes { get; set; }

        /// <summary>
        /// The date and time the appointment was created - WITHOUT TIME ZONE!! Always in local time.
        /// </summary>
        public DateTime CreatedDateTime { get; set; }

        /// <summary>
        /// The creator of this appointment.
        /// </summary>
        public string CreatedBy { get; set; }

        /// <summary>
        /// The date and time the appointment was changed - WITHOUT TIME ZONE!! Always in local time.
        /// </summary>
        public DateTime ChangedDateTime { get; set; }

        /// <summary>
        /// The user having changed this appointment.
        /// </summary>
        public string ChangedBy { get; set; }

        /// <summary>
        /// Is this appointment deleted.
        /// </summary>
        public bool IsDeleted { get; set; }

        /// <summary>
        /// The moving of the appointment - not used yet.
        /// </summary>
        public string MoveParams { get; set; }

        /// <summary>
        /// Any extended options of this appointment - e.g. Color.
        /// </summary>
        public string Options { get; set; }

        /// <summary>
        /// All attendees of this appointment. Separated by "@'
        /// Attendee-Properties are: TYPE=INDIVIDUAL/GROUP/RESOURCE/ ROLE=CHAIR/REG-PARTICIPANT/OPT-PARTICIPANT/NON-PARTICIPANT/OWNER/ LABEL=Name/ PARTSTAT=NEEDS-ACTION/ACCEPTED/ DECLINED/TENTATIVE/DELEGATED RSVP=TRUE/FALSE DELEGATE=EMail/ DELEGATOR=Email/ MEMBER=Email/ SENTBY=Email/ EMAIL=EMail/ ATTENDEE=Langername
        /// </summary>
        public string Attendees { get; set; }

        /// <summary>
        /// Is appointment is cancelled. IsDeleted has it previously. We currently don't support it - we set it to new status CANCELLED
        /// </summary>
        public bool IsCancelled { get; set; }

        /// <summary>
        /// The recurrence state of thsi appointment object.
        /// </summary>
        public RMCalendarRecurrenceState RecurrenceState { get; set; }

        /// <summary>
        /// Property to check if this instance is an valid appointment.
        /// </summary>
        public bool IsValid { get; set; }
    }

    /// <summary>
    /// Plain data holder with no defaults. Strings start as null and dates as DateTime.MinValue, so
    /// an unset Erledigt reads as MinValue.
    /// </summary>
    public class RMCalendarDeadlineInfo
    {
        public string ID { get; set; }

        public DateTime Fristablauf { get; set; }

        public string Fristgrund { get; set; }

        public DateTime Fristbeginn { get; set; }

        public string Aktennummer { get; set; }

        public string Aktenkurzbezeichnung { get; set; }

        public string Aktenzeichen { get; set; }

        public string SB { get; set; }

        public DateTime Erledigt { get; set; }

        public string VonSB { get; set; }

        public string Bemerkung { get; set; }

        public string PoolKuerzel { get; set; }

        /// <summary>
        /// This is a plain settable flag and is not derived from the other fields; whoever fills
        /// the object has to set it.
        /// </summary>
        public bool IsValid { get; set; }
    }
}
