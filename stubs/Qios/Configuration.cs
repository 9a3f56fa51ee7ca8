// Stand-in for Qios.DevSuite (a commercial ribbon control library, not rebuilt): the enums, value types
// and configuration bags that the CAM Modeler's MainForm sets. The bags store values; the items read
// what changes the picture (icon sizes, directions, padding, caption, font, input style) when they lay out.
using System.Drawing;
using System.Windows.Forms;

namespace Qios.DevSuite.Components
{
    // Only the member names the callers use; 0, the default of each, is left unnamed.
    public enum QTristateBool { True = 1, False = 2 }
    public enum QPartDirection { Vertical = 1 }
    public enum QPartAlignment { Centered = 1 }
    public enum QCompositeItemLayout { Table = 1, Flow = 2 }
    public enum QCompositeMenuItemContentType { Icon = 1 }
    public enum QCompositeScrollVisibility { None = 1 }
    public enum QContentAlignment { Near = 1 }
    public enum QDrawTextOptions { PathEllipsis = 1 }
    public enum QInputBoxStyle { DropDownList = 1, ComboBox = 2 }
    public enum QMenuAnimationType { None = 1 }
    public enum QTabStripScrollBehaviors { ScrollButtons = 1 }

    public struct QPadding
    {
        internal readonly Padding Value;

        public QPadding(int left, int top, int right, int bottom)
        {
            Value = new Padding(left, top, right, bottom);
        }
    }

    public class QFontDefinition
    {
        private readonly string _family;
        private readonly FontStyle _style;
        private readonly float _size;

        /// <summary>A null family or a size below 0 keeps the one of the font it is applied to.</summary>
        public QFontDefinition(string family, bool bold, bool italic, bool underline, bool strikeout, float size)
        {
            _family = family;
            _size = size;
            _style = (bold ? FontStyle.Bold : 0) | (italic ? FontStyle.Italic : 0)
                | (underline ? FontStyle.Underline : 0) | (strikeout ? FontStyle.Strikeout : 0);
        }

        internal Font CreateFont(Font baseFont)
        {
            return new Font(_family ?? baseFont.FontFamily.Name, _size > 0 ? _size : baseFont.Size, _style);
        }
    }

    public class QColor
    {
        internal QColor(Color current)
        {
            Current = current;
        }

        public Color Current { get; }
    }

    /// <summary>The colours an item is painted with.</summary>
    public class QColorScheme
    {
        public QColor CompositeText { get; } = new QColor(SystemColors.ControlText);
    }

    public class QIconConfiguration
    {
        public Size IconSize { get; set; }
        public QPadding Padding { get; set; }
    }

    public class QCompositeMenuItemConfiguration
    {
        public QIconConfiguration IconConfiguration { get; } = new QIconConfiguration();
        public QCompositeItemLayout Layout { get; set; }
        public Size MinimumSize { get; set; }
    }

    public class QCompositeItemConfiguration
    {
        public Size MinimumSize { get; set; }
        public bool StretchHorizontal { get; set; }
        public bool StretchVertical { get; set; }
    }

    public class QScrollConfiguration
    {
        public QCompositeScrollVisibility ScrollVertical { get; set; }
    }

    public class QCompositeGroupConfiguration
    {
        public QPartDirection Direction { get; set; }
        public QCompositeItemLayout Layout { get; set; }
        public QPadding Padding { get; set; }
        public QScrollConfiguration ScrollConfiguration { get; } = new QScrollConfiguration();
    }

    public class QCompositeTextConfiguration
    {
        public QPartAlignment AlignmentVertical { get; set; }
        public QDrawTextOptions DrawTextOptions { get; set; }
        public QFontDefinition FontDefinition { get; set; }
        public bool StretchHorizontal { get; set; }
    }

    public class QInputBoxConfiguration
    {
        private readonly ComboBox _box;
        private QInputBoxStyle _inputStyle;

        internal QInputBoxConfiguration(ComboBox box)
        {
            _box = box;
        }

        /// <summary>DropDownList: choose only from the list; ComboBox: type or choose.</summary>
        public QInputBoxStyle InputStyle
        {
            get { return _inputStyle; }
            set
            {
                _inputStyle = value;
                _box.DropDownStyle = value == QInputBoxStyle.DropDownList ? ComboBoxStyle.DropDownList : ComboBoxStyle.DropDown;
            }
        }
    }

    public class QToolTipConfiguration
    {
        public bool AnimateWindow { get; set; }
        public int AutoPopDelay { get; set; }
        public bool FlipWindow { get; set; }
    }

    public class QChildWindowConfiguration
    {
        public QMenuAnimationType AnimateShowType { get; set; }
    }
}
