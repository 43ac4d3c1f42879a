/*
 * A flat button preset for a form's button bar: docked right, 43 by 42 pixels, image above text,
 * no border, not a tab stop, and hidden until shown. Each shadowed property only forwards to its
 * base property but carries a DefaultValue equal to what the constructor sets, so the designer
 * skips serializing those values and Reset restores them. Clicks go to ordinary Click subscribers
 * when there are any, and otherwise to the internal ButtonClick delegate.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using galvolin.ui;

namespace galvolin.ui;

public class RAFormButton : XPButton
{
    /// <summary>
    /// Fallback click target, used by OnClick only when no handler is attached to the Click event.
    /// </summary>
    internal EventHandler ButtonClick;
    /// <summary>
    /// These DefaultValue attributes must stay equal to the constructor's assignments; if they
    /// differ, the designer serializes values it should skip and Reset restores the wrong value.
    /// </summary>
    [DefaultValue(DockStyle.Right)]
    public new DockStyle Dock
    {
        get
        {
            return base.Dock;
        }
        set
        {
            base.Dock = value;
        }
    }

    [DefaultValue(typeof(Padding), "0; 0; 0; 0")]
    public new Padding FlatAppearanceBorderWidths
    {
        get
        {
            return base.FlatAppearanceBorderWidths;
        }
        set
        {
            base.FlatAppearanceBorderWidths = value;
        }
    }

    [DefaultValue(FlatStyle.Flat)]
    public new FlatStyle FlatStyle
    {
        get
        {
            return base.FlatStyle;
        }
        set
        {
            base.FlatStyle = value;
        }
    }

    [DefaultValue(ContentAlignment.MiddleLeft)]
    public new ContentAlignment ImageAlign
    {
        get
        {
            return base.ImageAlign;
        }
        set
        {
            base.ImageAlign = value;
        }
    }

    [DefaultValue(typeof(Padding), "4; 4; 4; 4")]
    public new Padding Margin
    {
        get
        {
            return base.Margin;
        }
        set
        {
            base.Margin = value;
        }
    }

    [DefaultValue(typeof(Size), "0, 42")]
    public new Size MaximumSize
    {
        get
        {
            return base.MaximumSize;
        }
        set
        {
            base.MaximumSize = value;
        }
    }

    [DefaultValue(typeof(Size), "43, 42")]
    public new Size MinimumSize
    {
        get
        {
            return base.MinimumSize;
        }
        set
        {
            base.MinimumSize = value;
        }
    }

    [DefaultValue(typeof(Padding), "4; 0; 0; 0")]
    public new Padding Padding
    {
        get
        {
            return base.Padding;
        }
        set
        {
            base.Padding = value;
        }
    }

    [DefaultValue(typeof(Size), "43, 42")]
    public new Size Size
    {
        get
        {
            return base.Size;
        }
        set
        {
            base.Size = value;
        }
    }

    [DefaultValue(BtnStyle.Flat)]
    public new BtnStyle Style
    {
        get
        {
            return base.Style;
        }
        set
        {
            base.Style = value;
        }
    }

    [DefaultValue(false)]
    public new bool TabStop
    {
        get
        {
            return base.TabStop;
        }
        set
        {
            base.TabStop = value;
        }
    }

    [DefaultValue(TextImageRelation.ImageAboveText)]
    public new TextImageRelation TextImageRelation
    {
        get
        {
            return base.TextImageRelation;
        }
        set
        {
            base.TextImageRelation = value;
        }
    }

    [DefaultValue(false)]
    public new bool UseVisualStyleBackColor
    {
        get
        {
            return base.UseVisualStyleBackColor;
        }
        set
        {
            base.UseVisualStyleBackColor = value;
        }
    }

    [DefaultValue(false)]
    public new bool Visible
    {
        get
        {
            return base.Visible;
        }
        set
        {
            base.Visible = value;
        }
    }     
    /// <summary>
    /// Assigns the same values the DefaultValue attributes declare; a MaximumSize width of 0 leaves
    /// the width unbounded while the height is capped at 42.
    /// </summary>
    public RAFormButton()
        : base()
    {
        Dock = DockStyle.Right;
        this.FlatAppearance.BorderColor = Color.White;
        this.FlatAppearance.BorderSize = 0;
        FlatAppearanceBorderWidths = new Padding(0);
        FlatStyle = FlatStyle.Flat;
        ImageAlign = ContentAlignment.MiddleLeft;
        Margin = new Padding(4);
        MaximumSize = new Size(0, 42);
        MinimumSize = new Size(43, 42);
        Padding = new Padding(4, 0, 0, 0);
        Size = new Size(43, 42);
        Style = BtnStyle.Flat;
        TabStop = false;
        TextImageRelation = TextImageRelation.ImageAboveText;
        UseVisualStyleBackColor = false;
        Visible = false;
    }
    /// <exclude />
    protected override void OnClick(EventArgs e)
    {
        // Raising base.OnClick only when Click has subscribers keeps the two routes exclusive:
        // with a Click handler attached, ButtonClick is not called, and with neither attached, the
        // click does nothing.
        if (HasEventHandler(this, "EventClick"))
        {
            base.OnClick(e);
        }
        else if (ButtonClick != null)
        {
            ButtonClick(this, e);
        }
    }

    private bool HasEventHandler(Control control, string eventName)
    {
        // Reads the protected Events list of Component through reflection, because the stored
        // handlers are not exposed publicly.
        var eventHandlerList = (EventHandlerList)typeof(Component)
            .GetProperty("Events", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance)
            .GetValue(control, null);
        // The event key is the private static field of Control named by eventName, such as
        // EventClick, and its value indexes the handler list; a name with no such field makes
        // GetField return null, so the following GetValue throws.
        var eventKey = typeof(Control).GetField(eventName, System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Static).GetValue(null);
        var handler = eventHandlerList[eventKey];
        // A missing entry gives null, so the result is true only when at least one delegate is
        // attached.
        return handler != null && handler.GetInvocationList().Any();
    }
}
