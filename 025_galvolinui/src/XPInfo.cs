using System.Windows.Forms;

namespace galvolin.ui
{
    public class XPInfo
    {
        #region ShowDialog Overloads
        /// <summary>
        /// Zeigt einen einfaches Informationsdialogfeld von Welvenor an, dasder Prompt mitgegeben wird.
        /// </summary>
        /// <param name="Prompt">Text, der angezeigt werden soll.</param>
        /// <param name="Title">Überschrift des Dialogfelds</param>
        /// <returns>ja/nein</returns>
        public static bool ShowDialog(string Prompt, string Title)
        {
            xpInfoDialog dlg = new(Prompt, Title, XPInfoDialogIconEnum.LightOn, true, true, "no text");
            DialogResult result = dlg.ShowDialog();
            if (result == DialogResult.Yes)
            {
                return true;
            }
            return false;
        }
        /// <summary>
        /// Zeigt einen einfaches Informationsdialogfeld von Welvenor an, dasder Prompt mitgegeben wird.
        /// </summary>
        /// <param name="Prompt">Text, der angezeigt werden soll.</param>
        /// <param name="Title">Überschrift des Dialogfelds</param>
        /// <param name="CheckboxVisible">Legt fest, ob die Checkbox im Dialogfeld sichtbar sein soll.</param>
        /// <returns>ja/nein</returns>
        public static bool ShowDialog(string Prompt, string Title, bool CheckboxVisible)
        {
            xpInfoDialog dlg = new(Prompt, Title, XPInfoDialogIconEnum.LightOn, CheckboxVisible, true, "no text");
            return dlg.ShowDialog() == DialogResult.Yes;
        }
        /// <summary>
        /// Zeigt einen einfaches Informationsdialogfeld von Welvenor an, das der Prompt mitgegeben wird.
        /// </summary>
        /// <param name="Prompt">Text, der angezeigt werden soll.</param>
        /// <param name="Title">Überschrift des Dialogfelds</param>
        /// <param name="CheckboxVisible">Legt fest, ob die Checkbox im Dialogfeld sichtbar sein soll.</param>
        /// <param name="CheckBoxEnabled">Legt fest, ob die Checkbox im Dialogfeld bedienbar sein soll.</param>
        /// <returns>ja/nein</returns>
        public static bool ShowDialog(string Prompt, string Title, bool CheckboxVisible, bool CheckBoxEnabled)
        {
            xpInfoDialog dlg = new(Prompt, Title, XPInfoDialogIconEnum.LightOn, CheckboxVisible, CheckBoxEnabled, "no text");
            return dlg.ShowDialog() == DialogResult.Yes;
        }
        /// <summary>
        /// Zeigt einen einfaches Informationsdialogfeld von Welvenor an, das der Prompt mitgegeben wird.
        /// </summary>
        /// <param name="Prompt">Text, der angezeigt werden soll.</param>
        /// <param name="Title">Überschrift des Dialogfelds</param>
        /// <param name="CheckboxVisible">Legt fest, ob die Checkbox im Dialogfeld sichtbar sein soll.</param>
        /// <param name="CheckboxText">Den Text hinter der Checkbox.</param>
        /// <returns>ja/nein</returns>
        public static bool ShowDialog(string Prompt, string Title, bool CheckboxVisible, string CheckboxText)
        {
            xpInfoDialog dlg = new(Prompt, Title, XPInfoDialogIconEnum.LightOn, CheckboxVisible, true, CheckboxText);
            return dlg.ShowDialog() == DialogResult.Yes;
        }
        /// <summary>
        /// Zeigt einen Informationsdialogfeld von Welvenor an, das der Prompt mitgegeben wird.
        /// </summary>
        /// <param name="Prompt">Text, der angezeigt werden soll.</param>
        /// <param name="Title">Überschrift des Dialogfelds</param>
        /// <param name="IconIndex">Anzuzeigendes Icon im Dialogfeld</param>
        /// <returns>ja/nein</returns>
        public static bool ShowDialog(string Prompt, string Title, XPInfoDialogIconEnum IconIndex)
        {
            xpInfoDialog dlg = new(Prompt, Title, IconIndex, true, true, "no text");
            return dlg.ShowDialog() == DialogResult.Yes;
        }
        /// <summary>
        /// Zeigt einen Informationsdialogfeld von Welvenor an, das der Prompt mitgegeben wird.
        /// </summary>
        /// <param name="Prompt">Text, der angezeigt werden soll.</param>
        /// <param name="Title">Überschrift des Dialogfelds</param>
        /// <param name="IconIndex">Anzuzeigendes Icon im Dialogfeld</param>
        /// <param name="CheckboxVisible">Legt fest, ob die Checkbox im Dialogfeld sichtbar sein soll.</param>
        /// <returns>ja/nein</returns>
        public static bool ShowDialog(string Prompt, string Title, XPInfoDialogIconEnum IconIndex, bool CheckboxVisible)
        {
            xpInfoDialog dlg = new(Prompt, Title, IconIndex, CheckboxVisible, true, "no text");
            return dlg.ShowDialog() == DialogResult.Yes;
        }
        /// <summary>
        /// Zeigt einen Informationsdialogfeld von Welvenor an, das der Prompt mitgegeben wird.
        /// </summary>
        /// <param name="Prompt">Text, der angezeigt werden soll.</param>
        /// <param name="Title">Überschrift des Dialogfelds</param>
        /// <param name="IconIndex">Anzuzeigendes Icon im Dialogfeld</param>
        /// <param name="CheckboxVisible">Legt fest, ob die Checkbox im Dialogfeld sichtbar sein soll.</param>
        /// <param name="CheckboxText">Den Text hinter der Checkbox.</param>
        /// <returns>ja/nein</returns>
        public static bool ShowDialog(string Prompt, string Title, XPInfoDialogIconEnum IconIndex, bool CheckboxVisible, string CheckboxText)
        {
            xpInfoDialog dlg = new(Prompt, Title, IconIndex, CheckboxVisible, true, CheckboxText);
            return dlg.ShowDialog() == DialogResult.Yes;
        }
        /// <summary>
        /// Zeigt einen Informationsdialogfeld von Welvenor an, das der Prompt mitgegeben wird.
        /// </summary>
        /// <param name="Prompt">Text, der angezeigt werden soll.</param>
        /// <param name="Title">Überschrift des Dialogfelds</param>
        /// <param name="IconIndex">Anzuzeigendes Icon im Dialogfeld</param>
        /// <param name="CheckboxVisible">Legt fest, ob die Checkbox im Dialogfeld sichtbar sein soll.</param>
        /// <param name="CheckBoxEnabled">Legt fest, ob die Checkbox im Dialogfeld bedienbar sein soll.</param>
        /// <param name="CheckboxText">Den Text hinter der Checkbox.</param>
        /// <returns>ja/nein</returns>
        public static bool ShowDialog(string Prompt, string Title, XPInfoDialogIconEnum IconIndex, bool CheckboxVisible, string CheckboxText, bool CheckBoxEnabled)
        {
            xpInfoDialog dlg = new(Prompt, Title, IconIndex, CheckboxVisible, CheckBoxEnabled, CheckboxText);
            return dlg.ShowDialog() == DialogResult.Yes;
        }
        /// <summary>
        /// Zeigt einen Informationsdialogfeld von Welvenor an, das der Prompt mitgegeben wird.
        /// </summary>
        /// <param name="Prompt">Text, der angezeigt werden soll.</param>
        /// <param name="Title">Überschrift des Dialogfelds</param>
        /// <param name="UserControl">Einzubindendes UserControl.</param>
        /// <returns>Dialogfeldresult</returns>
        public static bool ShowDialog(string Prompt, string Title, Control UserControl)
        {
            xpInfoDialog dlg = new(Prompt, Title, XPInfoDialogIconEnum.LightOn, true, true, "no text");
            if (UserControl != null)
            {
                dlg.AddControl(UserControl);
            }
            return dlg.ShowDialog() == DialogResult.Yes;
        }
        /// <summary>
        /// Zeigt einen Informationsdialogfeld von Welvenor an, das der Prompt mitgegeben wird.
        /// </summary>
        /// <param name="Prompt">Text, der angezeigt werden soll.</param>
        /// <param name="Title">Überschrift des Dialogfelds</param>
        /// <param name="CheckboxVisible">Legt fest, ob die Checkbox im Dialogfeld sichtbar sein soll.</param>
        /// <param name="UserControl">Einzubindendes UserControl.</param>
        /// <returns>Dialogfeldresult</returns>
        public static bool ShowDialog(string Prompt, string Title, bool CheckboxVisible, Control UserControl)
        {
            xpInfoDialog dlg = new(Prompt, Title, XPInfoDialogIconEnum.LightOn, CheckboxVisible, true, "no text");
            if (UserControl != null)
            {
                dlg.AddControl(UserControl);
            }
            return dlg.ShowDialog() == DialogResult.Yes;
        }
        /// <summary>
        /// Zeigt einen Informationsdialogfeld von Welvenor an, das der Prompt mitgegeben wird.
        /// </summary>
        /// <param name="Prompt">Text, der angezeigt werden soll.</param>
        /// <param name="Title">Überschrift des Dialogfelds</param>
        /// <param name="CheckboxVisible">Legt fest, ob die Checkbox im Dialogfeld sichtbar sein soll.</param>
        /// <param name="CheckBoxEnabled">legt fest, ob die Checkbox im Dialogfeld bedienbar sein soll.</param>
        /// <param name="UserControl">Einzubindendes UserControl.</param>
        /// <returns>Dialogfeldresult</returns>
        public static bool ShowDialog(string Prompt, string Title, bool CheckboxVisible, bool CheckBoxEnabled, Control UserControl)
        {
            xpInfoDialog dlg = new(Prompt, Title, XPInfoDialogIconEnum.LightOn, CheckboxVisible, CheckBoxEnabled, "no text");
            if (UserControl != null)
            {
                dlg.AddControl(UserControl);
            }
            return dlg.ShowDialog() == DialogResult.Yes;
        }
        /// <summary>
        /// Zeigt einen Informationsdialogfeld von Welvenor an, das der Prompt mitgegeben wird.
        /// </summary>
        /// <param name="Prompt">Text, der angezeigt werden soll.</param>
        /// <param name="Title">Überschrift des Dialogfelds</param>
        /// <param name="CheckboxVisible">Legt fest, ob die Checkbox im Dialogfeld sichtbar sein soll.</param>
        /// <param name="CheckboxText">Den Text hinter der Checkbox.</param>
        /// <param name="UserControl">Einzubindendes UserControl.</param>
        /// <returns>ja/nein</returns>
        public static bool ShowDialog(string Prompt, string Title, bool CheckboxVisible, string CheckboxText, Control UserControl)
        {
            xpInfoDialog dlg = new(Prompt, Title, XPInfoDialogIconEnum.LightOn, CheckboxVisible, true, CheckboxText);
            if (UserControl != null)
            {
                dlg.AddControl(UserControl);
            }
            return dlg.ShowDialog() == DialogResult.Yes;
        }
        /// <summary>
        /// Zeigt einen Informationsdialogfeld von Welvenor an, das der Prompt mitgegeben wird.
        /// </summary>
        /// <param name="Prompt">Text, der angezeigt werden soll.</param>
        /// <param name="Title">Überschrift des Dialogfelds</param>
        /// <param name="IconIndex">Anzuzeigendes Icon im Dialogfeld</param>
        /// <param name="UserControl">Einzubindendes UserControl.</param>
        /// <returns>Dialogfeldresult</returns>
        public static bool ShowDialog(string Prompt, string Title, XPInfoDialogIconEnum IconIndex, Control UserControl)
        {
            xpInfoDialog dlg = new(Prompt, Title, IconIndex, true, true, "no text");
            if (UserControl != null)
            {
                dlg.AddControl(UserControl);
            }
            return dlg.ShowDialog() == DialogResult.Yes;
        }
        /// <summary>
        /// Zeigt einen Informationsdialogfeld von Welvenor an, das der Prompt mitgegeben wird.
        /// </summary>
        /// <param name="Prompt">Text, der angezeigt werden soll.</param>
        /// <param name="Title">Überschrift des Dialogfelds</param>
        /// <param name="IconIndex">Anzuzeigendes Icon im Dialogfeld</param>
        /// <param name="CheckboxVisible">Legt fest, ob die Checkbox im Dialogfeld sichtbar sein soll.</param>
        /// <param name="UserControl">Einzubindendes UserControl.</param>
        /// <returns>Dialogfeldresult</returns>
        public static bool ShowDialog(string Prompt, string Title, XPInfoDialogIconEnum IconIndex, bool CheckboxVisible, Control UserControl)
        {
            xpInfoDialog dlg = new(Prompt, Title, IconIndex, CheckboxVisible, true, "no text");
            if (UserControl != null)
            {
                dlg.AddControl(UserControl);
            }
            return dlg.ShowDialog() == DialogResult.Yes;
        }
        /// <summary>
        /// Zeigt einen Informationsdialogfeld von Welvenor an, das der Prompt mitgegeben wird.
        /// </summary>
        /// <param name="Prompt">Text, der angezeigt werden soll.</param>
        /// <param name="Title">Überschrift des Dialogfelds</param>
        /// <param name="IconIndex">Anzuzeigendes Icon im Dialogfeld</param>
        /// <param name="CheckboxVisible">Legt fest, ob die Checkbox im Dialogfeld sichtbar sein soll.</param>
        /// <param name="CheckboxText">Den Text hinter der Checkbox.</param>
        /// <param name="UserControl">Einzubindendes UserControl.</param>
        /// <returns>Dialogfeldresult</returns>
        public static bool ShowDialog(string Prompt, string Title, XPInfoDialogIconEnum IconIndex, bool CheckboxVisible, string CheckboxText, Control UserControl)
        {
            xpInfoDialog dlg = new(Prompt, Title, IconIndex, CheckboxVisible, true, CheckboxText);
            if (UserControl != null)
            {
                dlg.AddControl(UserControl);
            }
            return dlg.ShowDialog() == DialogResult.Yes;
        }
        /// <summary>
        /// Zeigt einen Informationsdialogfeld von Welvenor an, das der Prompt mitgegeben wird.
        /// </summary>
        /// <param name="Prompt">Text, der angezeigt werden soll.</param>
        /// <param name="Title">Überschrift des Dialogfelds</param>
        /// <param name="IconIndex">Anzuzeigendes Icon im Dialogfeld</param>
        /// <param name="CheckboxVisible">Legt fest, ob die Checkbox im Dialogfeld sichtbar sein soll.</param>
        /// <param name="CheckBoxEnabled">Legt fest, ob die Checkbox im Dialogfeld bedienbar sein soll.</param>
        /// <param name="CheckboxText">Den Text hinter der Checkbox.</param>
        /// <param name="UserControl">Einzubindendes UserControl.</param>
        /// <returns>Dialogfeldresult</returns>
        public static bool ShowDialog(string Prompt, string Title, XPInfoDialogIconEnum IconIndex, bool CheckboxVisible, string CheckboxText, bool CheckBoxEnabled, Control UserControl)
        {
            xpInfoDialog dlg = new(Prompt, Title, IconIndex, CheckboxVisible, CheckBoxEnabled, CheckboxText);
            if (UserControl != null)
            {
                dlg.AddControl(UserControl);
            }
            return dlg.ShowDialog() == DialogResult.Yes;
        }
        #endregion
    }
}
