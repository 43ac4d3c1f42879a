// Stand-in for Infragistics.Win.UltraWinEditors (Infragistics WinForms, not served here): own code, written from the callers.
// Each editor is the WinForms control it resembles; appearances and glyph settings keep what callers set.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinEditors
{
    /// <summary>A button at an editor's edge; the editor shows it as a small Button.</summary>
    public abstract class EditorButtonBase
    {
        private bool _visible = true;
        protected EditorButtonBase() : this("") { }
        protected EditorButtonBase(string key) { Key = key ?? ""; }
        public string Key { get; set; }
        public bool Visible
        {
            get => _visible;
            set { _visible = value; if (ButtonControl != null) ButtonControl.Visible = value; }
        }
        public bool Enabled { get; set; } = true;
        public int Width { get; set; } = 20;
        public Appearance Appearance { get; set; } = new Appearance();
        public UIElementButtonStyle ButtonStyle { get; set; }
        public EditorButtonEditor Editor { get; internal set; }
        internal Button ButtonControl { get; set; }
        protected virtual UIElement CreateUIElement(UIElement previousElement, UIElement parentElement)
            => new EditorButtonUIElement(parentElement) { Button = this };
        internal UIElement CreateElement(UIElement parentElement) => CreateUIElement(null, parentElement);
    }

    public class EditorButton : EditorButtonBase
    {
        public EditorButton() { }
        public EditorButton(string key) : base(key) { }
        public string Text { get; set; }
    }

    /// <summary>What a button knows of the editor it sits on.</summary>
    public class EditorButtonEditor
    {
        internal EditorButtonEditor(UIElement element) { ElementBeingEdited = element; }
        public UIElement ElementBeingEdited { get; }
    }

    public class EditorButtonUIElement : UIElement
    {
        public EditorButtonUIElement(UIElement parent) : base(parent) { }
        public EditorButtonBase Button { get; set; }
        public bool AutoScrollEnabled { get; set; }
        internal bool MouseDown(MouseEventArgs e) { UIElement capture = null; return OnMouseDown(e, false, ref capture); }
        internal bool MouseUp(MouseEventArgs e) => OnMouseUp(e);
    }

    public class EditorButtonsCollection : List<EditorButtonBase>
    {
        private readonly UltraTextEditor _owner;
        internal EditorButtonsCollection(UltraTextEditor owner) { _owner = owner; }
        public bool Exists(string key) => Find(b => b.Key == key) != null;
        public EditorButtonBase this[string key] => Find(b => b.Key == key);
        public new void Add(EditorButtonBase button)
        {
            base.Add(button);
            _owner.AttachButton(button);
        }
    }

    /// <summary>A TextBox; buttons added to ButtonsRight sit at its right edge.</summary>
    public class UltraTextEditor : TextBox, ISupportInitialize
    {
        public UltraTextEditor()
        {
            ButtonsRight = new EditorButtonsCollection(this);
            TextChanged += (s, e) => ValueChanged?.Invoke(this, e);
        }
        public event EventHandler ValueChanged;
        public EditorButtonsCollection ButtonsRight { get; }
        public bool UseAppStyling { get; set; }
        public bool AlwaysInEditMode { get; set; }
        public void BeginInit() { }
        public void EndInit() { }

        internal void AttachButton(EditorButtonBase button)
        {
            var control = new UIElement(this, this);
            var element = (EditorButtonUIElement)button.CreateElement(control);
            button.Editor = new EditorButtonEditor(control);
            var b = new Button
            {
                Dock = DockStyle.Right,
                Width = button.Width,
                Visible = button.Visible,
                Enabled = button.Enabled,
                Image = button.Appearance.Image as Image,
                Text = (button as EditorButton)?.Text ?? "",
                Cursor = Cursors.Default,
                TabStop = false,
            };
            b.MouseDown += (s, e) => element.MouseDown(e);
            b.MouseUp += (s, e) => element.MouseUp(e);
            // Only Visible is forwarded to this Button later; changes to Enabled, Width, Text or
            // Appearance made after the button is added do not show, unlike the real editor.
            button.ButtonControl = b;
            Controls.Add(b);
        }
    }

    public class UltraCheckEditor : CheckBox, ISupportInitialize
    {
        public GlyphInfoBase GlyphInfo { get; set; }
        public bool UseAppStyling { get; set; }
        public DefaultableBoolean UseOsThemes { get; set; }
        public void BeginInit() { }
        public void EndInit() { }
    }

    /// <summary>A group of radio buttons, one for each item.</summary>
    public class UltraOptionSet : FlowLayoutPanel, ISupportInitialize
    {
        /// <summary>
        /// Has no Items collection, Value or CheckedIndex and creates no radio buttons, so it stays
        /// an empty panel; Infragistics' UltraOptionSet builds its options from Items.
        /// </summary>
        public GlyphInfoBase GlyphInfo { get; set; }
        public bool UseAppStyling { get; set; }
        public DefaultableBoolean UseOsThemes { get; set; }
        public void BeginInit() { }
        public void EndInit() { }
    }

    /// <summary>
    /// Value is DateTimePicker's DateTime, which cannot be null; Infragistics'
    /// UltraDateTimeEditor.Value is an object that accepts null for an empty date.
    /// </summary>
    public class UltraDateTimeEditor : DateTimePicker, ISupportInitialize
    {
        public void BeginInit() { }
        public void EndInit() { }
    }

    /// <summary>A colour chooser: its text names the colour, a click opens the colour dialog.</summary>
    public class UltraColorPicker : TextBox, ISupportInitialize
    {
        private Color _color = Color.Empty;
        public UltraColorPicker()
        {
            ReadOnly = true;
            Click += (s, e) =>
            {
                using (var dlg = new ColorDialog { Color = _color })
                    if (dlg.ShowDialog(FindForm()) == DialogResult.OK) Color = dlg.Color;
            };
        }
        public Color Color
        {
            get => _color;
            set { _color = value; Text = value.IsKnownColor || value.IsNamedColor ? value.Name : value.IsEmpty ? "" : ColorTranslator.ToHtml(value); }
        }
        public EmbeddableElementDisplayStyle DisplayStyle { get; set; }
        public void BeginInit() { }
        public void EndInit() { }
    }
}
