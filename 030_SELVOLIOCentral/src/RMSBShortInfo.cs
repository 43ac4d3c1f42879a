/*
 * Plain data holder for one SB: shortcut, first, last and display name, user number, picture file
 * and ranking, each defaulting to an empty string or 0. ToString builds the list text.
 */
using System;

namespace SELVOLIO.Central
{
    /// <summary>
    /// Kurzinformationen über einen Sachbearbeiter
    /// </summary>
    public class RMSBShortInfo
    {
        public string ShortCut
        {
            get { return _shortCut; }
            set { _shortCut = value; }
        }


        public string FirstName
        {
            get { return _firstName; }
            set { _firstName = value; }
        }


        public string LastName
        {
            get { return _lastName; }
            set { _lastName = value; }
        }


        public string Name
        {
            get { return _name; }
            set { _name = value; }
        }


        public int RMUserNumber
        {
            get { return _rmUserNumber; }
            set { _rmUserNumber = value; }
        }


        public string RMUserPictureFile
        {
            get { return _rmUserPictureFile; }
            set { _rmUserPictureFile = value; }
        }

        public int Ranking
        {
            get { return _ranking; }
            set { _ranking = value; }
        }

        /// <summary>
        /// String-Repräsentation des Objekts
        /// </summary>
        public override string ToString()
        {
            // The shortcut is put in brackets only when set, e.g. "AB" and "Name" give "(AB)
            // Name". Without a shortcut, Trim drops the leading space and only the name remains.
            string sb = (!string.IsNullOrEmpty(_shortCut)) ? "(" + _shortCut + ")" : "";
            return string.Format("{0} {1}", sb, _name).Trim();
        }

        string _shortCut = "";
        string _firstName = "";
        string _lastName = "";
        string _name = "";
        int _rmUserNumber = 0;
        string _rmUserPictureFile = "";
        int _ranking = 0;
    }
}
