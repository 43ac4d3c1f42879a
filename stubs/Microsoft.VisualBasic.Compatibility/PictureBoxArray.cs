// Stand-in for Microsoft.VisualBasic.Compatibility.VB6.PictureBoxArray (VB6 compatibility library):
// a control array of picture boxes, indexed as the upgraded designer sets them.
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;

namespace Microsoft.VisualBasic.Compatibility.VB6
{
    public class PictureBoxArray : Component, ISupportInitialize
    {
        private readonly SortedDictionary<short, PictureBox> items = new SortedDictionary<short, PictureBox>();

        public PictureBoxArray(IContainer container) { container?.Add(this); }

        public void SetIndex(PictureBox item, short index) => items[index] = item;

        public void BeginInit() { }
        public void EndInit() { }
    }
}
