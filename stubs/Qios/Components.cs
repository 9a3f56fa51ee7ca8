// Stand-in for Qios.DevSuite (a commercial ribbon control library, not rebuilt): the composite items the
// CAM Modeler's MainForm puts on its ribbon, each shown by a plain WinForms control (its view).
using System;
using System.Drawing;
using System.Windows.Forms;

namespace Qios.DevSuite.Components
{
    public class QCompositeEventArgs : EventArgs
    {
    }

    public delegate void QCompositeEventHandler(object sender, QCompositeEventArgs e);

    /// <summary>An item of a ribbon page, panel or group. An item without content of its own takes no room.</summary>
    public class QCompositeItem
    {
        private Control _view;
        private bool _enabled = true;
        private bool _visible = true;

        public bool Enabled
        {
            get { return _enabled; }
            set { _enabled = value; View.Enabled = value; }
        }

        public bool Visible
        {
            get { return _visible; }
            set { _visible = value; View.Visible = value; }
        }

        /// <summary>The WinForms control that shows the item; its Tag is the item.</summary>
        internal Control View
        {
            get
            {
                if (_view == null)
                {
                    _view = CreateView();
                    _view.Tag = this;
                    _view.HandleCreated += (s, e) => UpdateView();
                }
                return _view;
            }
        }

        internal virtual Control CreateView()
        {
            return new Control { Size = Size.Empty, Margin = Padding.Empty };
        }

        /// <summary>Puts the item's values (and its configuration's) on its view.</summary>
        internal virtual void UpdateView()
        {
        }

        /// <summary>An item inside this one was activated.</summary>
        internal virtual void OnChildActivated(QCompositeEventArgs e)
        {
        }
    }

    public class QCompositeItemCollection
    {
        private readonly Control _host;

        internal QCompositeItemCollection(Control host)
        {
            _host = host;
        }

        public void Add(QCompositeItem item)
        {
            _host.Controls.Add(item.View);
        }
    }

    /// <summary>Lays out its children in a row, or in a column while vertical() says so; sized to them.</summary>
    internal sealed class FlowView : FlowLayoutPanel
    {
        private readonly Func<bool> _vertical;

        internal FlowView(Func<bool> vertical)
        {
            _vertical = vertical;
            AutoSize = true;
            AutoSizeMode = AutoSizeMode.GrowAndShrink;
            WrapContents = false;
            Margin = new Padding(1);
        }

        protected override void OnLayout(LayoutEventArgs levent)
        {
            FlowDirection direction = _vertical() ? FlowDirection.TopDown : FlowDirection.LeftToRight;
            if (FlowDirection != direction)
            {
                FlowDirection = direction;
            }
            base.OnLayout(levent);
        }
    }

    public class QCompositeGroup : QCompositeItem
    {
        public QCompositeGroup()
        {
            Items = new QCompositeItemCollection(View);
        }

        public QCompositeGroupConfiguration Configuration { get; } = new QCompositeGroupConfiguration();
        public QCompositeItemCollection Items { get; }

        internal override Control CreateView()
        {
            return new FlowView(() => Configuration.Direction == QPartDirection.Vertical);
        }

        internal override void UpdateView()
        {
            View.Padding = Configuration.Padding.Value;
        }
    }

    /// <summary>Hosts a WinForms control at ControlSize, or larger where the control sizes itself to its text.</summary>
    public class QCompositeItemControl : QCompositeItem
    {
        private Control _control;
        private Size _controlSize;

        public Control Control
        {
            get { return _control; }
            set
            {
                if (_control != null)
                {
                    View.Controls.Remove(_control);
                }
                _control = value;
                if (value != null)
                {
                    if (_controlSize.IsEmpty)
                    {
                        _controlSize = value.Size;
                    }
                    value.Dock = DockStyle.Fill;
                    View.Controls.Add(value);
                }
                UpdateView();
            }
        }

        public Size ControlSize
        {
            get { return _controlSize; }
            set { _controlSize = value; UpdateView(); }
        }

        internal override Control CreateView()
        {
            return new Panel { Margin = new Padding(1) };
        }

        internal override void UpdateView()
        {
            Size size = _controlSize;
            if (_control != null && _control.AutoSize)
            {
                Size preferred = _control.PreferredSize;
                size = new Size(Math.Max(size.Width, preferred.Width), Math.Max(size.Height, preferred.Height));
            }
            View.Size = size;
        }
    }

    /// <summary>A text input box.</summary>
    public class QCompositeItemInputBox : QCompositeItem
    {
        /// <summary>
        /// This stub never reads MinimumSize or the Stretch flags, so the box keeps ControlSize,
        /// unlike Qios DevSuite, whose items take their configured minimum size and stretch when
        /// asked.
        /// </summary>
        public QCompositeItemConfiguration Configuration { get; } = new QCompositeItemConfiguration();
        public TextBox InputBox { get; } = new TextBox();

        public Size ControlSize
        {
            get { return InputBox.Size; }
            set { InputBox.Size = value; }
        }

        internal override Control CreateView()
        {
            return InputBox;
        }
    }

    /// <summary>A combo box, as the input box of a ribbon input box item.</summary>
    public class QInputBox : ComboBox
    {
        public QInputBox()
        {
            Configuration = new QInputBoxConfiguration(this);
        }

        public QInputBoxConfiguration Configuration { get; }
        public bool AcceptsReturn { get; set; }
        public bool AcceptsTab { get; set; }
    }

    public class QCompositeText : QCompositeItem
    {
        private string _title = "";
        private QFontDefinition _appliedFont;

        public string Title
        {
            get { return _title; }
            set { _title = value ?? ""; UpdateView(); }
        }

        public QCompositeTextConfiguration Configuration { get; } = new QCompositeTextConfiguration();
        public QColorScheme ColorScheme { get; } = new QColorScheme();

        internal override Control CreateView()
        {
            return new TextView { AutoSize = true, Margin = new Padding(2) };
        }

        internal override void UpdateView()
        {
            var label = (TextView)View;
            label.Text = _title;
            label.ForeColor = ColorScheme.CompositeText.Current;
            if (Configuration.FontDefinition != null && Configuration.FontDefinition != _appliedFont)
            {
                label.Font = Configuration.FontDefinition.CreateFont(label.Font);
                _appliedFont = Configuration.FontDefinition;
            }
            label.Anchor = Configuration.AlignmentVertical == QPartAlignment.Centered ? AnchorStyles.Left : AnchorStyles.Top | AnchorStyles.Left;
            if (Configuration.DrawTextOptions == QDrawTextOptions.PathEllipsis)
            {
                // As wide as the group allows; a longer path is shortened in its middle.
                label.Flags = TextFormatFlags.PathEllipsis;
                label.AutoSize = false;
                label.Anchor = AnchorStyles.Left | AnchorStyles.Right;
                label.Height = label.Font.Height + 2;
            }
        }

        private sealed class TextView : Label
        {
            internal TextFormatFlags Flags;

            protected override void OnPaint(PaintEventArgs e)
            {
                if (Flags == 0)
                {
                    base.OnPaint(e);
                    return;
                }
                TextRenderer.DrawText(e.Graphics, Text, Font, ClientRectangle, ForeColor, Flags | TextFormatFlags.VerticalCenter);
            }
        }
    }

    /// <summary>A push button; raises ItemActivated when clicked, and the event of the items around it.</summary>
    public class QCompositeButton : QCompositeItem
    {
        private string _title = "";

        public string Title
        {
            get { return _title; }
            set { _title = value ?? ""; UpdateView(); }
        }

        public event QCompositeEventHandler ItemActivated;

        internal override Control CreateView()
        {
            var button = new CheckBox
            {
                Appearance = Appearance.Button,
                AutoCheck = false,
                TextAlign = ContentAlignment.MiddleCenter,
                ImageAlign = ContentAlignment.MiddleCenter,
                TextImageRelation = TextImageRelation.ImageAboveText,
                Margin = new Padding(1),
            };
            button.Click += (s, e) => Activate();
            return button;
        }

        internal override void UpdateView()
        {
            View.Text = _title;
            View.Size = TextRenderer.MeasureText(_title, View.Font) + new Size(16, 10);
        }

        internal void Activate()
        {
            var e = new QCompositeEventArgs();
            ItemActivated?.Invoke(this, e);
            for (Control c = View.Parent; c != null; c = c.Parent)
            {
                (c.Tag as QCompositeItem)?.OnChildActivated(e);
            }
        }
    }
}
