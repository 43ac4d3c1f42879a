/*
 * Converts between a document status number and the item a selector shows for it. It uses one
 * status collection shared by all instances, taken from DokumentStatusCollection.Instance on first
 * read unless replaced through the static setter.
 */
using System;
using System.Globalization;
using System.Linq;
using System.Windows.Data;
using galvolin.bu.dms.Data;

namespace Selvolio.EAkte.Shared.Views.Helper
{

    public class StatusToSelectedItemConverter : IValueConverter
    {
        private static DokumentStatusCollection _dmsDokStatusCollection;

        /// <summary>
        /// Assigning null makes the next read fetch the shared instance again.
        /// </summary>
        public static DokumentStatusCollection DmsDokStatusCollection
        {
            get
            {
                if (_dmsDokStatusCollection == null)
                {
                    _dmsDokStatusCollection = DokumentStatusCollection.Instance;
                }

                return _dmsDokStatusCollection;
            }
            set
            {
                _dmsDokStatusCollection = value;
            }
        }

        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            if (value == null || value.GetType() != typeof(int))
            {
                return null;
            }

            try
            {
                // value == dokumentstatusnummer!!
                var status = (int) value;
                // Matches on the entry key, which is the status number itself, not its position in
                // the collection.
                var theStatusInList = DmsDokStatusCollection.Where(e => e.Key == status).FirstOrDefault();

                return theStatusInList.Value.Tag;
            }
            catch (Exception)
            {
                return String.Empty;
            }
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            if (value == null || value.GetType() != typeof(System.Data.DataRowView))
            {
                return null;
            }

            var dataRow = value as System.Data.DataRowView;
            short stat;
            // Here the row's first column is parsed as a short and used as a position in the
            // collection, not as a key; a non-numeric column returns the row view unchanged.
            if (dataRow != null && Int16.TryParse(dataRow[0].ToString(), out stat))
                return DmsDokStatusCollection.ToList()[stat].Key;

            return value;
        }

    }
}
