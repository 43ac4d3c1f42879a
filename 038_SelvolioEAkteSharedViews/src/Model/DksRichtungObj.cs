/*
 * Wraps a CDKSVonAnValue whose direction is set once, from a string key or an EingangAusgangModi
 * value. It exposes that direction's display text as both TheValue and Text, and its description
 * as Tooltip. None of these properties changes after construction or raises notifications.
 */
using galvolin.bu.dms;
using galvolin.bu.dms.Data;
using GalaSoft.MvvmLight;
namespace Selvolio.EAkte.Shared.Views.Model
{
    public class DksRichtungObj : ViewModelBase
    {

        private CDKSVonAnValue _cdksvonanvalue;
        public DksRichtungObj(string sKVal)
        {
            _cdksvonanvalue = new CDKSVonAnValue();
            _cdksvonanvalue.TheRichtung = new CDKSRichtung(sKVal);
        }
        public DksRichtungObj(EingangAusgangModi weg)
        {
            _cdksvonanvalue = new CDKSVonAnValue();
            _cdksvonanvalue.TheRichtung = new CDKSRichtung(weg);
        }

        public string TheValue
        {
            get
            {
                return _cdksvonanvalue.TheRichtung.TheDisplayValue;
            }
        }

        public string Text
        {
            get
            {
                return _cdksvonanvalue.TheRichtung.TheDisplayValue;
            }
        }

        public string Tooltip
        {
            get
            {
                return _cdksvonanvalue.TheRichtung.TheDescription;
            }
        }
        
    }
}
