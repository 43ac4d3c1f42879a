/*
 * Maps a column data kind to the .NET type its values have: Text and Color both map to string, and
 * Integer maps to int.
 */
using System;
using System.Diagnostics;

namespace Selvolio.RaComfoBox.DataProvider.Model
{
#pragma warning disable CS1591 // Kommentar für öffentlich sichtbaren Typ oder Element fehlt

    public static class Extensions
    {
        public static Type MapType(this RaComfoBoxColumnDataType t)
        {
            switch (t)
            {
                case RaComfoBoxColumnDataType.Text: 
                    return typeof(string);
                case RaComfoBoxColumnDataType.Integer: 
                    return typeof(int);
                case RaComfoBoxColumnDataType.Color: 
                    return typeof(string);
            }
            // Any other value trips Debug.Assert in debug builds and falls back to string.
            Debug.Assert(false);
            return typeof(string);
        }
    }
}
