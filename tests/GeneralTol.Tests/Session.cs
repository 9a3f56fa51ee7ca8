using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using SolidEdge.StandIn;
using VALRETIA.SETool.GeneralTol;
using Xunit;
using Tool = VALRETIA.SETool.GeneralTol.VALRETIATool;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace GeneralTol.Tests
{
    /// <summary>
    /// Plays the add-in for General Tolerances: the stand-in Solid Edge with a document the test writes, the tool
    /// initialised with the stand-in's add-in object (InitializeToolEx2) and the global preferences holding the shipped
    /// tables, its command started on the document (StartCommand); the user's options go to a folder of the session.
    /// </summary>
    internal class Session : IDisposable
    {
        public readonly StandInApplication App = new StandInApplication();
        public readonly Tool Tool = new Tool();
        public readonly string Folder = Path.Combine(Path.GetTempPath(), "generaltol-tests", Guid.NewGuid().ToString("N"));
        public readonly string Tables;
        public readonly List<string> Messages = new List<string>();
        public StandInDocument Doc;

        /// <param name="tables">Copy the shipped tables into the global preferences.</param>
        public Session(bool tables = true)
        {
            Tables = Path.Combine(Folder, "GlobalPreferences");
            Directory.CreateDirectory(Tables);
            if (tables)
                foreach (string csv in Directory.GetFiles(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "GlobalPreferences"), "GenTol*.csv"))
                    File.Copy(csv, Path.Combine(Tables, Path.GetFileName(csv)));
            System.Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(Folder, "config"));
            Initialize();
        }

        public void Initialize()
        {
            object addIn = new StandInAddIn(App, Guid.NewGuid());
            Assert.True(Tool.InitializeToolEx2("en-US", ref addIn, Tables));
        }

        /// <summary>Writes the user's options (elements of ToolPrivateOptions) and initialises the tool again, as a new session.</summary>
        public void Options(string elements)
        {
            Directory.CreateDirectory(Path.GetDirectoryName(OptionsFile));
            File.WriteAllText(OptionsFile, "<Options><ToolPrivateOptions>" + elements + "</ToolPrivateOptions></Options>");
            Initialize();
        }

        /// <summary>The user's last choice: ISO 2768-1, lengths, class m.</summary>
        public const string LastIsoLengthM = "<LastTableName>ISO 2768-1</LastTableName><LastDimensionType>Length</LastDimensionType><LastClassIndex>1</LastClassIndex>";

        /// <summary>The user's options file of the tool.</summary>
        public string OptionsFile => Path.Combine(Folder, "config", "VALRETIA", "VALRETIA_Tools", "GenTol.xml");

        /// <summary>A document of that type with these elements, written and opened.</summary>
        public string Open(string type, string body, string name)
        {
            string file = Path.Combine(Folder, name);
            File.WriteAllText(file, $"<SolidEdgeDocument Type=\"{type}\">{body}</SolidEdgeDocument>");
            Doc = (StandInDocument)App.Documents.Open(file);
            return file;
        }

        /// <summary>A draft with one sheet of these dimensions.</summary>
        public string Draft(string dimensions = null) => Open("Draft", "<Sheet Name=\"Sheet1\">" + (dimensions ?? Dims) + "</Sheet>", "Drawing.dft");

        /// <summary>L25: 25 mm, R4: radius 4 mm, D8: diameter 8 mm, A30: 30°, L5000: 5 m, C10: arc length 10 mm.</summary>
        public static readonly string Dims = Dim("L25", 0.025) + Dim("R4", 0.004, "Radial") + Dim("D8", 0.008, "CircularDiameter")
            + Dim("A30", Math.PI / 6, "Angular") + Dim("L5000", 5) + Dim("C10", 0.01, "ArcLength");

        public static string Dim(string name, double value, string type = "Linear", string more = "") =>
            $"<Dimension Name=\"{name}\" Type=\"{type}\" Value=\"{value.ToString("R", System.Globalization.CultureInfo.InvariantCulture)}\" {more}/>";

        public StandInDimension Dimension(string name) =>
            Doc.Root.Descendants("Dimension").Where(d => (string)d.Attribute("Name") == name).Select(d => new StandInDimension(Doc, d)).Single();

        /// <summary>"DisplayType upper lower" of a dimension.</summary>
        public string Tolerance(string name)
        {
            StandInDimension d = Dimension(name);
            return $"{d.DisplayType.ToString().Replace("igDimDisplay", "")} {d.PrimaryUpperTolerance} {d.PrimaryLowerTolerance}".Trim();
        }

        /// <summary>Starts the command on the active document, as the add-in does; the message boxes it shows are closed.</summary>
        public void Start() => Run(() => { object doc = App.ActiveDocument; Tool.StartCommand(0, ref doc); });

        /// <summary>A click in Solid Edge's window (button 1 left, 2 right; shift 4 Alt) on a dimension or on nothing.</summary>
        public void Click(string dimension, short button = 1, short shift = 0) =>
            Run(() => App.RunningCommand.StandInMouse.Click(button, shift, dimension == null ? null : Dimension(dimension)));

        /// <summary>Runs the action; each message box it shows is kept in Messages and closed.</summary>
        public void Run(Action action)
        {
            var timer = new Timer { Interval = 50 };
            timer.Tick += (s, e) =>
            {
                foreach (Form box in Application.OpenForms.Cast<Form>().Where(f => f.Modal).ToList())
                {
                    var text = box.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance)?.GetValue(box);
                    Messages.Add(text as string ?? box.Text);
                    box.Close();
                }
            };
            timer.Start();
            try { action(); Application.DoEvents(); }
            finally { timer.Dispose(); }
        }

        public static FormTolerances Form => Application.OpenForms.OfType<FormTolerances>().FirstOrDefault(f => f.Visible);

        /// <summary>A private field of the form (its controls).</summary>
        public static T Field<T>(object owner, string name) =>
            (T)owner.GetType().GetField(name, BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance).GetValue(owner);

        public static ToolStripComboBox Standards => Field<ToolStripComboBox>(Form, "TStripComboTolStandard");

        /// <summary>The class buttons: text, * when checked.</summary>
        public static string[] Classes =>
            Field<FlowLayoutPanel>(Form, "ButtonPanel").Controls.Cast<RadioButton>().Select(b => b.Text + (b.Checked ? "*" : "")).ToArray();

        public static void PickClass(int index) => Field<FlowLayoutPanel>(Form, "ButtonPanel").Controls.Cast<RadioButton>().ElementAt(index).Checked = true;

        /// <summary>The grid's rows: range | deviation per class.</summary>
        public static string[] Rows =>
            Form.DataGridTol.Rows.Cast<DataGridViewRow>().Select(r => string.Join("|", r.Cells.Cast<DataGridViewCell>().Select(c => c.Value))).ToArray();

        /// <summary>The highlighted range row, -1 when none.</summary>
        public static int HighlightedRow =>
            Form.DataGridTol.Rows.Cast<DataGridViewRow>().ToList().FindIndex(r => r.Cells[0].Style.BackColor == System.Drawing.Color.Coral);

        public static string Status => Field<StatusStrip>(Form, "statusStrip1").Items[0].Text;

        public static string TableType => Field<ToolStripTextBox>(Form, "TStripTolDimType").Text;

        /// <summary>Calls a private event handler of the form.</summary>
        public static void Handle(string handler, EventArgs e = null)
        {
            Form.GetType().GetMethod(handler, BindingFlags.NonPublic | BindingFlags.Instance).Invoke(Form, new object[] { null, e ?? EventArgs.Empty });
            Application.DoEvents();
        }

        public void Dispose()
        {
            foreach (Form f in Application.OpenForms.Cast<Form>().ToList()) f.Dispose();
            Tool.TerminateTool();
            App.Quit();
            Directory.Delete(Folder, true);
        }
    }
}
