// Stand-in for Qios.DevSuite (a commercial ribbon control library, not rebuilt): the ribbon of the CAM
// Modeler's MainForm on plain WinForms controls: a tab strip over the active page; a page shows its panels
// in a row, a panel its items and its title.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace Qios.DevSuite.Components.Ribbon
{
    public class QRibbon : Control, ISupportInitialize
    {
        private readonly ToolStrip _tabStrip = new ToolStrip { GripStyle = ToolStripGripStyle.Hidden, Dock = DockStyle.None };
        private readonly List<QRibbonPage> _pages = new List<QRibbonPage>();
        private readonly Dictionary<QRibbonPage, ToolStripButton> _tabs = new Dictionary<QRibbonPage, ToolStripButton>();
        private QRibbonPage _active;
        private Form _form;

        public QRibbon()
        {
            Controls.Add(_tabStrip);
        }

        public QRibbonPage ActiveTabPage
        {
            get { return _active; }
            set { _active = value; UpdateTabs(); }
        }

        public Guid PersistGuid { get; set; }
        public QChildWindowConfiguration ChildWindowConfiguration { get; } = new QChildWindowConfiguration();
        public QTabStripConfiguration TabStripConfiguration { get; } = new QTabStripConfiguration();
        /// <summary>
        /// This stub stores these settings without applying them: each item's tooltip is a plain
        /// WinForms ToolTip with its default delay, unlike Qios DevSuite, which shows its own
        /// tooltip window under these settings.
        /// </summary>
        public QToolTipConfiguration ToolTipConfiguration { get; } = new QToolTipConfiguration();

        public void ActivateTabPage(QRibbonPage page)
        {
            ActiveTabPage = page;
        }

        /// <summary>Activates the next enabled page in tab order; past the last one only when wrap is set.</summary>
        public void ActivateNextTabPage(bool wrap)
        {
            List<QRibbonPage> pages = OrderedPages();
            int active = pages.IndexOf(_active);
            for (int n = 1; n <= pages.Count; n++)
            {
                int i = active + n;
                if (i >= pages.Count && !wrap)
                {
                    return;
                }
                QRibbonPage page = pages[i % pages.Count];
                if (page.Enabled)
                {
                    ActivateTabPage(page);
                    return;
                }
            }
        }

        void ISupportInitialize.BeginInit()
        {
        }

        void ISupportInitialize.EndInit()
        {
            UpdateTabs();
        }

        protected override void OnControlAdded(ControlEventArgs e)
        {
            base.OnControlAdded(e);
            if (e.Control is QRibbonPage page)
            {
                var tab = new ToolStripButton();
                tab.Click += (s, a) => ActivateTabPage(page);
                _tabs[page] = tab;
                _pages.Add(page);
                page.TextChanged += (s, a) => UpdateTabs();
                page.EnabledChanged += (s, a) => UpdateTabs();
                if (_active == null)
                {
                    _active = page;
                }
                UpdateTabs();
            }
        }

        /// <summary>Shows a tab per page in ButtonOrder, the active one checked, and only the active page.</summary>
        internal void UpdateTabs()
        {
            _tabStrip.Items.Clear();
            foreach (QRibbonPage page in OrderedPages())
            {
                ToolStripButton tab = _tabs[page];
                tab.Text = page.Text;
                tab.Enabled = page.Enabled;
                tab.Checked = page == _active;
                _tabStrip.Items.Add(tab);
                page.Visible = page == _active;
            }
            PerformLayout();
        }

        private List<QRibbonPage> OrderedPages()
        {
            return _pages.OrderBy(p => p.ButtonOrder).ToList();
        }

        protected override void OnLayout(LayoutEventArgs levent)
        {
            base.OnLayout(levent);
            int tabHeight = _tabStrip.PreferredSize.Height;
            _tabStrip.SetBounds(0, 0, Width, tabHeight);
            foreach (QRibbonPage page in _pages)
            {
                page.SetBounds(0, tabHeight, Width, Math.Max(0, Height - tabHeight));
            }
        }

        /// <summary>Items' shortcuts work anywhere in the form.</summary>
        protected override void OnParentChanged(EventArgs e)
        {
            base.OnParentChanged(e);
            if (_form == null && FindForm() is Form form)
            {
                _form = form;
                form.KeyPreview = true;
                form.KeyDown += FormKeyDown;
            }
        }

        private void FormKeyDown(object sender, KeyEventArgs e)
        {
            QRibbonItem item = FindShortcut(this, (Shortcut)e.KeyData);
            if (item != null && item.Enabled)
            {
                item.Activate();
                e.Handled = true;
            }
        }

        private static QRibbonItem FindShortcut(Control parent, Shortcut shortcut)
        {
            foreach (Control control in parent.Controls)
            {
                QRibbonItem item = control.Tag as QRibbonItem ?? FindShortcut(control, shortcut);
                if (item != null && item.Shortcut == shortcut)
                {
                    return item;
                }
            }
            return null;
        }
    }

    public class QTabStripConfiguration
    {
        /// <summary>
        /// This stub only stores these settings and nothing here reads them, so its tab strip never
        /// shows help or MDI buttons, unlike Qios DevSuite, whose ribbon tab strip shows or hides
        /// those buttons by these flags.
        /// </summary>
        public bool HelpButtonVisible { get; set; }
        public bool MdiCloseButtonVisible { get; set; }
        public bool MdiMinimizeButtonVisible { get; set; }
        public bool MdiRestoreButtonVisible { get; set; }
        public QContentAlignment NavigationAreaContentAlignment { get; set; }
        public QTabStripScrollBehaviors ScrollBehavior { get; set; }
    }

    /// <summary>A tab of the ribbon: its panels in a row.</summary>
    public class QRibbonPage : FlowLayoutPanel, ISupportInitialize
    {
        private int _buttonOrder;

        public QRibbonPage()
        {
            WrapContents = false;
            AutoScroll = true;
            Items = new QCompositeItemCollection(this);
        }

        /// <summary>The place of the page's tab.</summary>
        public int ButtonOrder
        {
            get { return _buttonOrder; }
            set { _buttonOrder = value; (Parent as QRibbon)?.UpdateTabs(); }
        }

        public Guid PersistGuid { get; set; }
        public QCompositeItemCollection Items { get; }
        public QRibbonPageConfiguration Configuration { get; } = new QRibbonPageConfiguration();
        public QToolTipConfiguration ToolTipConfiguration { get; } = new QToolTipConfiguration();

        void ISupportInitialize.BeginInit()
        {
        }

        void ISupportInitialize.EndInit()
        {
        }
    }

    public class QRibbonPageConfiguration
    {
        /// <summary>What the page's items use where their own configuration leaves a value unset.</summary>
        public QCompositeMenuItemConfiguration DefaultItemConfiguration { get; } = new QCompositeMenuItemConfiguration();
    }

    /// <summary>A titled group of items on a page; raises ItemActivated when an item in it is activated.</summary>
    public class QRibbonPanel : QCompositeItem
    {
        private readonly FlowView _itemArea;
        private readonly Label _caption = new Label { AutoSize = true, Anchor = AnchorStyles.None, Margin = new Padding(2) };
        private string _title = "";

        public QRibbonPanel()
        {
            _itemArea = new FlowView(() => Configuration.ItemAreaConfiguration.Direction == QPartDirection.Vertical);
            Items = new QCompositeItemCollection(_itemArea);
        }

        public string Title
        {
            get { return _title; }
            set { _title = value ?? ""; UpdateView(); }
        }

        /// <summary>Shown when the panel is collapsed; this stand-in never collapses a panel.</summary>
        public Icon Icon { get; set; }
        public string HotkeyTextCollapsed { get; set; }
        public string HotkeyTextShowDialog { get; set; }
        public QCompositeItemCollection Items { get; }
        public QRibbonPanelConfiguration Configuration { get; } = new QRibbonPanelConfiguration();

        public event QCompositeEventHandler ItemActivated;

        internal override Control CreateView()
        {
            var view = new FlowView(() => true) { BorderStyle = BorderStyle.FixedSingle };
            view.Controls.Add(_itemArea);
            view.Controls.Add(_caption);
            return view;
        }

        internal override void UpdateView()
        {
            _caption.Text = _title;
            _caption.Visible = Configuration.CaptionConfiguration.Visible != QTristateBool.False;
        }

        internal override void OnChildActivated(QCompositeEventArgs e)
        {
            ItemActivated?.Invoke(this, e);
        }
    }

    public class QRibbonPanelConfiguration
    {
        public QRibbonCaptionConfiguration CaptionConfiguration { get; } = new QRibbonCaptionConfiguration();
        public QRibbonCollapsedConfiguration CollapsedConfiguration { get; } = new QRibbonCollapsedConfiguration();
        public QRibbonItemAreaConfiguration ItemAreaConfiguration { get; } = new QRibbonItemAreaConfiguration();
        public bool ShrinkVertical { get; set; }
    }

    public class QRibbonCaptionConfiguration
    {
        /// <summary>The panel's title; shown unless False.</summary>
        public QTristateBool Visible { get; set; }
        public QRibbonShowDialogConfiguration ShowDialogConfiguration { get; } = new QRibbonShowDialogConfiguration();
    }

    public class QRibbonShowDialogConfiguration
    {
        public QTristateBool Visible { get; set; }
    }

    public class QRibbonCollapsedConfiguration
    {
        public QTristateBool HasHotState { get; set; }
        public QIconConfiguration IconConfiguration { get; } = new QIconConfiguration();
    }

    public class QRibbonItemAreaConfiguration
    {
        public QPartDirection Direction { get; set; }
        public bool ShrinkVertical { get; set; }
    }

    /// <summary>A ribbon button: icon over title, shown pressed while Checked, with a tooltip and a shortcut.</summary>
    public class QRibbonItem : QCompositeButton
    {
        private Icon _icon;
        private bool _checked;
        private string _toolTipText;
        private ToolTip _toolTip;
        private QCompositeMenuItemContentType _contentType;

        public Icon Icon
        {
            get { return _icon; }
            set { _icon = value; UpdateView(); }
        }

        public bool Checked
        {
            get { return _checked; }
            set { _checked = value; ((CheckBox)View).Checked = value; }
        }

        public string ToolTipText
        {
            get { return _toolTipText; }
            set
            {
                _toolTipText = value;
                (_toolTip ?? (_toolTip = new ToolTip())).SetToolTip(View, value);
            }
        }

        /// <summary>Icon: the icon alone, without the title.</summary>
        public QCompositeMenuItemContentType ContentType
        {
            get { return _contentType; }
            set { _contentType = value; UpdateView(); }
        }

        public Shortcut Shortcut { get; set; }
        public QCompositeMenuItemConfiguration Configuration { get; } = new QCompositeMenuItemConfiguration();

        internal override void UpdateView()
        {
            var button = (CheckBox)View;
            string text = _contentType == QCompositeMenuItemContentType.Icon ? "" : Title;
            Size iconSize = IconSize();
            button.Image = _icon == null || iconSize.IsEmpty ? null : new Bitmap(new Icon(_icon, iconSize).ToBitmap(), iconSize);
            button.Text = text;
            Size textSize = text.Length == 0 ? Size.Empty : TextRenderer.MeasureText(text, button.Font);
            Size minimum = Configuration.MinimumSize;
            button.Size = new Size(Math.Max(minimum.Width, Math.Max(iconSize.Width, textSize.Width) + 10),
                Math.Max(minimum.Height, iconSize.Height + textSize.Height + 10));
        }

        /// <summary>The item's own icon size, else its page's default, else the icon's.</summary>
        private Size IconSize()
        {
            Size size = Configuration.IconConfiguration.IconSize;
            for (Control c = View.Parent; size.IsEmpty && c != null; c = c.Parent)
            {
                if (c is QRibbonPage page)
                {
                    size = page.Configuration.DefaultItemConfiguration.IconConfiguration.IconSize;
                }
            }
            return size.IsEmpty && _icon != null ? _icon.Size : size;
        }
    }

    /// <summary>Items in a row.</summary>
    public class QRibbonItemGroup : QCompositeItem
    {
        public QRibbonItemGroup()
        {
            Items = new QCompositeItemCollection(View);
        }

        public QCompositeItemConfiguration Configuration { get; } = new QCompositeItemConfiguration();
        public QCompositeItemCollection Items { get; }

        internal override Control CreateView()
        {
            return new FlowView(() => false);
        }
    }

    /// <summary>A combo box with its title before it.</summary>
    public class QRibbonInputBoxItem : QCompositeItem
    {
        private readonly Label _label = new Label { AutoSize = true, Anchor = AnchorStyles.Left, Visible = false };
        private string _title = "";

        public string Title
        {
            get { return _title; }
            set { _title = value ?? ""; UpdateView(); }
        }

        public Size ControlSize
        {
            get { return InputBox.Size; }
            set { InputBox.Size = value; }
        }

        public QCompositeItemConfiguration Configuration { get; } = new QCompositeItemConfiguration();
        public QInputBox InputBox { get; } = new QInputBox();

        internal override Control CreateView()
        {
            var view = new FlowView(() => false);
            view.Controls.Add(_label);
            view.Controls.Add(InputBox);
            return view;
        }

        internal override void UpdateView()
        {
            _label.Text = _title;
            _label.Visible = _title.Length > 0;
        }
    }

    /// <summary>A line between the items of a panel, across its direction.</summary>
    public class QRibbonSeparator : QCompositeItem
    {
        internal override Control CreateView()
        {
            return new Label { AutoSize = false, BorderStyle = BorderStyle.Fixed3D, Margin = new Padding(3) };
        }

        internal override void UpdateView()
        {
            bool vertical = (View.Parent as FlowLayoutPanel)?.FlowDirection == FlowDirection.TopDown;
            View.Anchor = vertical ? AnchorStyles.Left | AnchorStyles.Right : AnchorStyles.Top | AnchorStyles.Bottom;
            View.Size = vertical ? new Size(View.Parent.Width, 2) : new Size(2, 40);
        }
    }
}
