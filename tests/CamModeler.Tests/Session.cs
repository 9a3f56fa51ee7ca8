using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using System.Xml.Linq;
using SolidEdge.StandIn;
using VALRETIA.SETool.CamModeler;
using Tool = VALRETIA.SETool.CamModeler.VALRETIATool;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace CamModeler.Tests
{
    /// <summary>
    /// Plays the add-in for the CAM Modeler: the stand-in Solid Edge with a part the test writes, the tool initialised
    /// with the stand-in's add-in object (InitializeToolEx2) and its command started on the part (StartCommand).
    /// </summary>
    internal class Session : IDisposable
    {
        public const string Tol = "DisplayType=\"Unilateral\" UpperTolerance=\"+0.2\" LowerTolerance=\"-0.1\"";
        public const string Fit = "DisplayType=\"ToleranceClass\" HoleClass=\"H7\"";

        public readonly StandInApplication App = new StandInApplication();
        public readonly Tool Tool = new Tool();
        public readonly string Folder = Path.Combine(Path.GetTempPath(), "cammodeler-tests", Guid.NewGuid().ToString("N"));
        public readonly List<string> Messages = new List<string>();
        public StandInDocument Doc;

        /// <param name="globals">Global options of the tool (elements of ToolProperties1), e.g. "&lt;ShowInfoForm&gt;true&lt;/ShowInfoForm&gt;".</param>
        public Session(string globals = "", string teamcenter = null)
        {
            Directory.CreateDirectory(Folder);
            File.WriteAllText(Path.Combine(Folder, "CamMod.xml"), "<Options><ToolProperties1>" + globals + "</ToolProperties1></Options>");
            App.Teamcenter.CacheFolder = teamcenter;
            object addIn = new StandInAddIn(App, Guid.NewGuid());
            Assert.True(Tool.InitializeToolEx2("en-US", ref addIn, Folder));
        }

        /// <summary>A part of these elements (dimensions at least), written and opened.</summary>
        public string Part(string body, string name = "Part.par")
        {
            string file = Path.Combine(Folder, name);
            File.WriteAllText(file, "<SolidEdgeDocument Type=\"Part\"><Model/>" + body + "</SolidEdgeDocument>");
            Doc = (StandInDocument)App.Documents.Open(file);
            return file;
        }

        /// <summary>A: 50 mm +0.2/-0.1 (tolerance), B: 25 mm H7 (class), C: 10 mm, D: diameter 8 mm +0.2/-0.1.</summary>
        public static readonly string Body = Dim("A", 0.05, Tol) + Dim("B", 0.025, Fit) + Dim("C", 0.01) + Dim("D", 0.008, Tol, "CircularDiameter");

        public static string Dim(string name, double metres, string more = "", string type = "Linear") =>
            $"<Dimension Name=\"{name}\" SystemName=\"S{name}\" Type=\"{type}\" Value=\"{metres.ToString("R", System.Globalization.CultureInfo.InvariantCulture)}\" {more}/>";

        /// <summary>Starts the command on the active document, as the add-in does; the message boxes it shows are closed (answer).</summary>
        public void Start(DialogResult answer = DialogResult.OK) => Run(() => { object doc = App.ActiveDocument; Tool.StartCommand(0, ref doc); }, answer);

        /// <summary>Runs the action; each message box it shows is kept in Messages and answered.</summary>
        public void Run(Action action, DialogResult answer = DialogResult.OK)
        {
            var timer = new Timer { Interval = 50 };
            timer.Tick += (s, e) =>
            {
                foreach (Form box in Application.OpenForms.Cast<Form>().Where(f => f.Modal).ToList())
                {
                    var text = box.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance)?.GetValue(box);
                    Messages.Add(text as string ?? box.Text);
                    box.DialogResult = answer;
                    box.Close();
                }
            };
            timer.Start();
            try { action(); }
            finally { timer.Dispose(); }
        }

        public static T Form<T>() where T : Form => Application.OpenForms.OfType<T>().FirstOrDefault(f => f.Visible);

        /// <summary>A private field of a form (its controls).</summary>
        public static T Field<T>(object owner, string name) =>
            (T)owner.GetType().GetField(name, BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance).GetValue(owner);

        /// <summary>Calls a private event handler of a form.</summary>
        public static void Handle(object owner, string handler, EventArgs e = null)
        {
            MethodInfo m = owner.GetType().GetMethod(handler, BindingFlags.NonPublic | BindingFlags.Instance);
            m.Invoke(owner, new object[] { null, e ?? EventArgs.Empty });
            Application.DoEvents();
        }

        /// <summary>The rows of MainForm's list: name, value, class, upper, lower, calculation, CAM value, formula.</summary>
        public static string[][] Rows(MainForm form) =>
            Field<ListView>(form, "listViewNF1").Items.Cast<ListViewItem>()
                .Select(i => i.SubItems.Cast<ListViewItem.ListViewSubItem>().Skip(1).Select(s => s.Text).ToArray()).ToArray();

        /// <summary>Activates a ribbon item (Qios stand-in), as a click does.</summary>
        public static void Activate(object item)
        {
            typeof(Qios.DevSuite.Components.QCompositeButton).GetMethod("Activate", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(item, null);
            Application.DoEvents();
        }

        public static void Activate(object form, string item) => Activate(form.GetType().GetField(item, BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance).GetValue(form));

        /// <summary>The focus leaves the control (its Leave event).</summary>
        public static void Leave(Control control) =>
            typeof(Control).GetMethod("OnLeave", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(control, new object[] { EventArgs.Empty });

        public static ListView List(MainForm form) => Field<ListView>(form, "listViewNF1");

        public static string[] Checked(MainForm form) => List(form).Items.Cast<ListViewItem>().Where(i => i.Checked).Select(i => i.SubItems[1].Text).ToArray();

        /// <summary>Column of each row (1 name ... 7 CAM value).</summary>
        public static string[] Column(MainForm form, int column) => List(form).Items.Cast<ListViewItem>().Select(i => i.SubItems[column].Text).ToArray();

        /// <summary>Picks a row's own calculation: a click in its calculation column opens the combo box, then the choice.</summary>
        public static void PickCalculation(MainForm form, int row, int calculation)
        {
            ListView list = List(form);
            int x = list.Columns.Cast<ColumnHeader>().Take(6).Sum(c => c.Width) + 2;
            var item = list.Items[row];
            form.GetType().GetMethod("ListViewNF1_MouseUp", BindingFlags.NonPublic | BindingFlags.Instance)
                .Invoke(form, new object[] { list, new MouseEventArgs(MouseButtons.Left, 1, x, item.Bounds.Top + 2, 0) });
            Field<ComboBox>(form, "cboListView").SelectedIndex = calculation;
            Application.DoEvents();
        }

        /// <summary>The value attribute (metres) of a dimension in a saved document.</summary>
        public static double Value(string file, string dimension) =>
            double.Parse((string)XDocument.Load(file).Descendants("Dimension").First(d => (string)d.Attribute("Name") == dimension).Attribute("Value"),
                System.Globalization.CultureInfo.InvariantCulture);

        public void Dispose()
        {
            foreach (Form f in Application.OpenForms.Cast<Form>().ToList()) f.Dispose();
            Tool.TerminateTool();
            App.Quit();
        }
    }
}
