namespace galvolin.ui.wdm
{
    using System;
    using System.Drawing;
    using System.Windows.Forms;

    /// <summary>
    /// Element kinds of a WDM form page; the numbers are those stored in the form files
    /// (BT_81..BT_99 are the free subject lines, user entry number = value - 80).
    /// </summary>
    public enum enumType
    {
        None = -1,
        Variable = 0,
        Aktenkurzbezeichnung = 1,
        Aktennummer = 3,
        Anrede = 4,
        Betreff = 5,
        Sachbearbeiter = 6,
        Datum = 7,
        Adresse1 = 10,
        Adresse2 = 12,
        Rechnungsnummer = 14,
        UStNr = 23,
        Durchwahl = 24,
        SB_77 = 77,
        SB_78 = 78,
        SB_79 = 79,
        BT_81 = 81,
        BT_82 = 82,
        BT_83 = 83,
        BT_84 = 84,
        BT_85 = 85,
        BT_86 = 86,
        BT_87 = 87,
        BT_88 = 88,
        BT_89 = 89,
        BT_90 = 90,
        BT_91 = 91,
        BT_92 = 92,
        BT_93 = 93,
        BT_94 = 94,
        BT_95 = 95,
        BT_96 = 96,
        BT_97 = 97,
        BT_98 = 98,
        BT_99 = 99,
        CheckBox = 100,
        Text = 800,
        BarCodeAktennummer = 999,
        LineVert = 1000,
        LineHoriz = 1001,
        Line = 1002,
        Rectangle = 1003,
        Picture = 1004,
        Circle = 1007
    }

    public enum enumVarType
    {
        String = 0,
        CheckBox = 1
    }

    public enum enumModus
    {
        Editieren = 0,
        DatenEingabe = 1,
        TabStop = 2
    }

    /// <summary>Text alignment as stored in the form files ("alignment=").</summary>
    public enum alignment
    {
        Left = 0,
        Center = 1,
        Right = 2,
        Justify = 3
    }

    /// <summary>Element type numbers as integers.</summary>
    public enum IEnumRepEInt
    {
        TypeVar = (int)enumType.Variable
    }

    /// <summary>
    /// An input field of a form page: painted like its text, and edited through the control that
    /// ToControl creates (a check box for check box variables, else a text box), whose Tag is the
    /// element.
    /// </summary>
    internal class RepElementVariable : RepElementText
    {
        public RepElementVariable(RepElemenetBaseData elemData) :
            base(elemData)
        {
        }

        public Control ToControl()
        {
            Control ctrl;
            if (VarType == enumVarType.CheckBox)
            {
                RepElemCheckBox cb = new RepElemCheckBox();
                cb.Tag = this;
                cb.Text = Text;
                ctrl = cb;
            }
            else
            {
                ctrl = new TextBox() { BorderStyle = BorderStyle.None, Multiline = Height > Font.Height * 2, Text = Text, Tag = this };
            }
            ctrl.Font = Font;
            ctrl.Bounds = new Rectangle((int)Left, (int)Top, (int)Width, (int)Height);
            ctrl.Enabled = Enabled;
            edCtrl = ctrl;
            return ctrl;
        }
    }
}
