/*
 * Describes one grid column: caption, name, data type, maximum size, visibility and editability.
 * The defaults make a visible, editable text column of size 1024, and Assign fills the column from
 * a ColumnFormat for a zero-based column index.
 */
using Selvolio.RaComfoBox.DataProvider.Model;
using System.Text.RegularExpressions;

namespace Selvolio.RaComfoBox.DataProvider.Model
{
#pragma warning disable CS1591 // Kommentar für öffentlich sichtbaren Typ oder Element fehlt

    public class RaComfoBoxColumnDefinition
    {
        public string Caption
        {
            get;
            set;
        }

        public string Name
        {
            get;
            set;
        }

        public RaComfoBoxColumnDataType DataType
        {
            get;
            set;
        }

        public int DataSize
        {
            get;
            set; 
        }

        public bool Visible
        {
            get;
            set;
        }

        public bool AllowEdit
        {
            get;
            set;
        }
    
        public RaComfoBoxColumnDefinition()
        {
            this.Caption = "";
            this.Visible = true;
            this.DataType = RaComfoBoxColumnDataType.Text;
            this.DataSize = 1024;
            this.AllowEdit = true;
        }

        internal RaComfoBoxColumnDefinition(ColumnFormat cf, int column):this()
        {
            Assign(cf,column);
        }

        internal void Assign(ColumnFormat cf, int column)
        {
            // Uses the column's own caption when ColCaptions covers it, otherwise the format's
            // Description and Name.
            if (cf.ColCaptions != null && column < cf.ColCaptions.Length)
            {
                Caption = cf.ColCaptions[column];
                Name = Caption;
            }
            else
            {
                Caption = cf.Description;
                Name = cf.Name;
            }

            // ColorCol and TextCol count from 1; when neither matches, DataType keeps its current
            // value.
            if( cf.ColorCol == column+1 )
            {
                DataType = RaComfoBoxColumnDataType.Color;
            }
            else if ( cf.TextCol == column+1 )
            {
                DataType = RaComfoBoxColumnDataType.Text;
            }

            if( cf.MaxLength != null && column < cf.MaxLength.Length)
            {
                DataSize = cf.MaxLength[column];
            }

            // View lists the visible columns as '+'-separated one-based numbers, so "1+3" shows
            // columns 0 and 2 and hides the rest.
            if (!string.IsNullOrEmpty(cf.View))
            {
                string[] args = cf.View.Split(new char[] { '+' });
                Visible = System.Linq.Enumerable.Contains(args,(column+1).ToString());
            }
            AllowEdit = true;
            if (!string.IsNullOrEmpty(cf.ColAttrib))
            {
                // The '#'-delimited block around "Locked" is split on '#', and the column whose
                // slot holds text is locked: "####Locked" gives five slots and locks only column
                // 4. Columns past the last slot stay editable.
                Regex r = new Regex("#*Locked#*", RegexOptions.IgnoreCase);
                if (!r.IsMatch(cf.ColAttrib))
                    AllowEdit = true;
                else
                {
                    string[] attr = r.Match(cf.ColAttrib).Value.Split("#".ToCharArray());
                    AllowEdit = (attr.Length <= column || string.IsNullOrEmpty(attr[column]));
                }
            }
        }
    }
}
