// The stand-in Solid Edge window (the host CAD system is not rebuilt): the add-in's buttons of the active
// environment, grouped by ribbon tab and group, kept enabled and labelled by OnCommandUpdateUI and run by
// OnCommand; the active document's content as a tree and its dimensions as a list: a click on a dimension there is a
// click in Solid Edge's graphic window, raised as the running command's mouse event with the dimension located
// (left, Alt+left, right ...), a click on the list's empty space one on nothing.
using System;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using System.Xml.Linq;

namespace SolidEdge.StandIn
{
    internal class MainWindow : Form
    {
        private readonly StandInAddInHost _host;
        private readonly ToolStrip _ribbon = new ToolStrip { ImageScalingSize = new Size(32, 32) };
        private readonly TreeView _content = new TreeView { Dock = DockStyle.Fill };
        private readonly ListBox _dimensions = new ListBox { Dock = DockStyle.Right, Width = 300, IntegralHeight = false };
        private readonly ToolStripStatusLabel _status = new ToolStripStatusLabel();
        private readonly Timer _updateTimer = new Timer { Interval = 500 };

        public MainWindow(StandInAddInHost host)
        {
            _host = host;
            Text = "Solid Edge (stand-in)";
            Size = new Size(900, 600);
            var menu = new MenuStrip();
            var file = new ToolStripMenuItem("&File");
            file.DropDownItems.Add("&Open...", null, (s, e) => OpenDocument());
            file.DropDownItems.Add("&Close document", null, (s, e) => ActiveDocument?.Close(false));
            file.DropDownItems.Add("E&xit", null, (s, e) => Close());
            menu.Items.Add(file);
            var statusBar = new StatusStrip();
            statusBar.Items.Add(_status);
            Controls.Add(_content);
            Controls.Add(_dimensions);
            Controls.Add(_ribbon);
            Controls.Add(menu);
            Controls.Add(statusBar);
            MainMenuStrip = menu;

            host.Application.Events.AfterEnvironmentActivate += env => BeginInvokeIfReady(ShowActiveDocument);
            _updateTimer.Tick += (s, e) => { UpdateButtons(); ShowDimensions(); };
            _dimensions.MouseUp += (s, e) => ClickDimension(e);
            Load += (s, e) => { ShowActiveDocument(); _updateTimer.Start(); };
            FormClosed += (s, e) => _updateTimer.Stop();
        }

        private StandInDocument ActiveDocument => _host.Application.StandInDocuments.Active;

        private void BeginInvokeIfReady(Action action)
        {
            if (IsHandleCreated) BeginInvoke(action);
        }

        private void OpenDocument()
        {
            using (var dialog = new OpenFileDialog { Filter = "Solid Edge documents|*.par;*.psm;*.asm;*.dft" })
                if (dialog.ShowDialog(this) == DialogResult.OK) _host.Application.Documents.Open(dialog.FileName);
        }

        /// <summary>Buttons of the active environment and the active document's content.</summary>
        private void ShowActiveDocument()
        {
            _ribbon.Items.Clear();
            string lastGroup = null;
            foreach (StandInCommandBarButton button in _host.ActiveButtons())
            {
                string group = button.CommandBarName.Replace('\n', ' ');
                if (group != lastGroup)
                {
                    if (lastGroup != null) _ribbon.Items.Add(new ToolStripSeparator());
                    _ribbon.Items.Add(new ToolStripLabel(group) { ForeColor = SystemColors.GrayText });
                    lastGroup = group;
                }
                var item = new ToolStripButton(_host.AddIn.CommandText(button.CommandID, 1))
                {
                    Tag = button,
                    ToolTipText = _host.AddIn.CommandText(button.CommandID, 3),
                    TextImageRelation = TextImageRelation.ImageAboveText,
                    Image = button.FaceFile != null && File.Exists(button.FaceFile) ? Image.FromFile(button.FaceFile) : null,
                };
                item.Click += (s, e) => _host.RunCommand(button.CommandID);
                _ribbon.Items.Add(item);
            }
            UpdateButtons();

            StandInDocument doc = ActiveDocument;
            Text = "Solid Edge (stand-in)" + (doc != null ? " - " + doc.Name : "");
            _status.Text = "Environment: " + _host.Application.ActiveEnvironment;
            _content.Nodes.Clear();
            if (doc != null) _content.Nodes.Add(Node(doc.Root));
            _content.ExpandAll();
            ShowDimensions();
        }

        /// <summary>The dimensions of the active document that can be seen (PMI ones only while the model shows them).</summary>
        private StandInDimension[] VisibleDimensions()
        {
            StandInDocument doc = ActiveDocument;
            if (doc == null) return new StandInDimension[0];
            return doc.Root.Descendants("Dimension").Select(d => new StandInDimension(doc, d))
                .Where(d => !d.IsPMI || (doc.PMI.ShowDimensions && !d.HidePMI)).ToArray();
        }

        /// <summary>Lists the dimensions with their values and tolerances, when they changed.</summary>
        private void ShowDimensions()
        {
            string[] lines = VisibleDimensions().Select(d => $"{d.Name} ({d.DimensionType.ToString().Replace("igDimType", "")}) {d.Value} " +
                $"{d.DisplayType.ToString().Replace("igDimDisplay", "")} {d.PrimaryUpperTolerance} {d.PrimaryLowerTolerance}").ToArray();
            if (lines.SequenceEqual(_dimensions.Items.Cast<string>())) return;
            _dimensions.Items.Clear();
            _dimensions.Items.AddRange(lines);
        }

        /// <summary>A click in the graphic window on the dimension under the mouse: button 1 left, 2 right, 3 middle; shift 1 Shift, 2 Ctrl, 4 Alt.</summary>
        private void ClickDimension(MouseEventArgs e)
        {
            int index = _dimensions.IndexFromPoint(e.Location);
            StandInDimension[] dims = VisibleDimensions();
            short button = (short)(e.Button == MouseButtons.Right ? 2 : e.Button == MouseButtons.Middle ? 3 : 1);
            short shift = (short)(((ModifierKeys & Keys.Shift) != 0 ? 1 : 0) | ((ModifierKeys & Keys.Control) != 0 ? 2 : 0) | ((ModifierKeys & Keys.Alt) != 0 ? 4 : 0));
            _host.Application.RunningCommand?.StandInMouse.Click(button, shift, index >= 0 && index < dims.Length ? dims[index] : null);
            ShowDimensions();
        }

        private static TreeNode Node(XElement element)
        {
            string name = (string)element.Attribute("Name");
            var node = new TreeNode(element.Name.LocalName + (name != null ? " " + name : "")) { Tag = element };
            foreach (XElement child in element.Elements()) node.Nodes.Add(Node(child));
            return node;
        }

        /// <summary>Asks the add-in for each button's state, as Solid Edge does while idle.</summary>
        private void UpdateButtons()
        {
            foreach (ToolStripButton item in _ribbon.Items.OfType<ToolStripButton>())
            {
                var button = (StandInCommandBarButton)item.Tag;
                item.Enabled = _host.UpdateCommand(button.CommandID, out string text);
                foreach (string line in text.Split('\n').Select(l => l.Trim('\r')))
                {
                    if (line.StartsWith("caption=")) item.Text = line.Substring(8);
                    else if (line.StartsWith("tooltip=")) item.ToolTipText = line.Substring(8);
                }
            }
        }
    }
}
