/*
 * Pairs a license owner with a license number; the parameterless constructor sets both to empty
 * strings.
 */
namespace ra.business.cloudbox.Model
{
    public class LicenseInfo
    {
        public string LicenseOwner { get; set; }

        public string LicenseNumber { get; set; }

        public LicenseInfo() : this(string.Empty, string.Empty)
        {            
        }

        public LicenseInfo(string licenseOwner, string licenseNumber)
        {
            LicenseOwner = licenseOwner;
            LicenseNumber = licenseNumber;
        }
    }
}
