// Stand-in for the Infragistics Windows Forms suite (commercial, not to be had here): the few
// members the project calls, built on Windows Forms' own Button and Label.
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Infragistics.Win
{
    public enum DefaultableBoolean { Default, True, False }

    /// <summary>How a label draws its text; only the vertical alignment is used.</summary>
    public class Appearance
    {
        public string TextVAlignAsString { get; set; } = "Default";
    }
}

namespace Infragistics.Win.Misc
{
    using Infragistics.Win;

    public class LayoutMargins
    {
        public int Left, Right, Top, Bottom;
    }

    /// <summary>A layout manager component; it holds its settings and lays nothing out.</summary>
    public class UltraGridBagLayoutManager : Component, ISupportInitialize
    {
        public UltraGridBagLayoutManager(IContainer container) { container?.Add(this); }
        public bool ExpandToFitWidth { get; set; }
        public LayoutMargins Margins { get; } = new LayoutMargins();
        public void BeginInit() { }
        public void EndInit() { }
    }

    /// <summary>A push button that can refuse focus.</summary>
    public class UltraButton : Button
    {
        private bool acceptsFocus = true;

        public bool AcceptsFocus
        {
            get { return acceptsFocus; }
            set { acceptsFocus = value; SetStyle(ControlStyles.Selectable, value); }
        }
        public bool ShowFocusRect { get; set; } = true;
        public bool ShowOutline { get; set; } = true;
        public DefaultableBoolean UseHotTracking { get; set; }
    }

    /// <summary>A label whose Appearance sets the vertical alignment of its text.</summary>
    public class UltraLabel : Label
    {
        private Appearance appearance = new Appearance();

        public Appearance Appearance
        {
            get { return appearance; }
            set
            {
                appearance = value ?? new Appearance();
                switch (appearance.TextVAlignAsString)
                {
                    case "Middle": TextAlign = ContentAlignment.MiddleLeft; break;
                    case "Bottom": TextAlign = ContentAlignment.BottomLeft; break;
                    default: TextAlign = ContentAlignment.TopLeft; break;
                }
            }
        }
    }
}
