using System;

namespace Selvolio.MasterData.DataProvider.Model
{
    /// <summary>
    /// One address of a search result.
    /// </summary>
    public class AddressM
    {
        public int Number { get; set; }
        public string FirstName { get; set; } = string.Empty;
        public string LastName { get; set; } = string.Empty;
        public string Country { get; set; } = string.Empty;
        public string Zipcode { get; set; } = string.Empty;
        public string City { get; set; } = string.Empty;
        public string Street { get; set; } = string.Empty;

        public string FullName => (FirstName + " " + LastName).Trim();

        /// <summary>The text the address box shows for this address.</summary>
        public string DisplayValue => Number.ToString();

        public AddressM()
        {
        }

        /// <summary>
        /// A row in the column order of the SELECT of tblAdressen: iAdressNummer, sVorname,
        /// sNachname, sLänderkennzeichen, sPLZ, sOrt, sStraße.
        /// </summary>
        public AddressM(object[] values)
        {
            Number = values[0] is DBNull ? 0 : Convert.ToInt32(values[0]);
            FirstName = Convert.ToString(values[1]);
            LastName = Convert.ToString(values[2]);
            Country = Convert.ToString(values[3]);
            Zipcode = Convert.ToString(values[4]);
            City = Convert.ToString(values[5]);
            Street = Convert.ToString(values[6]);
        }
    }
}
