using System;
using System.Collections.Generic;
using System.Windows;

namespace Selvolio.Shared.ViewModel.Resources
{
    /// <summary>
    /// A resource dictionary that loads each Source once: later dictionaries with the same Source
    /// merge the first one's instance instead of parsing the XAML again.
    /// </summary>
    public class SharedResourceDictionary : ResourceDictionary
    {
        private static readonly Dictionary<Uri, ResourceDictionary> SharedDictionaries = new Dictionary<Uri, ResourceDictionary>();

        private Uri _sourceUri;

        public new Uri Source
        {
            get { return _sourceUri; }
            set
            {
                _sourceUri = value;
                ResourceDictionary shared;
                if (!SharedDictionaries.TryGetValue(value, out shared))
                {
                    shared = new ResourceDictionary { Source = value };
                    SharedDictionaries.Add(value, shared);
                }

                MergedDictionaries.Add(shared);
            }
        }
    }
}
