/*
 * Runs the General Tolerances tool end to end through the Session helper. A test writes the
 * options and a document, starts the command as the add-in would, then plays clicks, handler calls
 * or a keystroke. It then checks the dimensions, the form, the status bar and the files written.
 * The first test instead loads the tool through the add-in loader and checks how it is registered.
 * Message boxes that appear during Start or Click are caught by the session's timer and collected
 * in Messages, so no test waits on one.
 */
using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using System.Xml.Linq;
using SolidEdge.StandIn;
using VALRETIA.Tools;
using Xunit;
using VALRETIA.SETool.GeneralTol;
using Tool = VALRETIA.SETool.GeneralTol.VALRETIATool;

namespace GeneralTol.Tests
{
    /// <summary>The General Tolerances jobs, each from the tool's start as the add-in runs it.</summary>
    public class JobTests
    {
        /// <summary>
        /// The status bar text while the command waits for clicks; later asserts compare against it
        /// alone or as the tail after a no-table sentence, so its wording lives in this one
        /// constant.
        /// </summary>
        private const string Prompt = "Click a dimension: left gives it the tolerance, Alt+left removes it, right ends.";

        [Fact]
        public void TheAddinsLoaderFindsAndInitialisesTheTool_InItsEnvironments()
        {
            var app = new StandInApplication();
            var tools = new SEAddinTools(false) { ToolPath = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Tools") };
            tools.LoadPBUSETools(app, new StandInAddIn(app, Guid.NewGuid()), new VALRETIATools_Licenses(), true, null);

            // The tool's ToString pins its name, short name, index, version and flags; with this
            // licence object it is initialised and enabled but reports unlicensed, and it has one
            // command.
            SEAddinTool tool = tools[2];
            Assert.Equal("General Tolerances (GenTol, index 2, v2, 1.0.0.0): initialised True, enabled True, licensed False, 1 commands", tool.ToString());
            Assert.Equal(new[] { "General Tolerances", "Dimensions", "GeneralTolerances.png" }, new[] { tool.Commands[0], tool.Groups[0], tool.Icons[0] });
            var commands = (Tool)tool.Tool;
            // Each of the four environment GUIDs must offer exactly command 0, and the GUID after
            // the loop must get null.
            foreach (string draftPartSheetMetalAssembly in new[] { "{08244193-B78D-11D2-9216-00C04F79BE98}", "{26618396-09D6-11d1-BA07-080036230602}",
                         "{26618398-09D6-11D1-BA07-080036230602}", "{26618395-09D6-11d1-BA07-080036230602}" })
                Assert.Equal(new[] { 0 }, commands.GetEnvironmentCommands(draftPartSheetMetalAssembly));
            Assert.Null(commands.GetEnvironmentCommands("{2C3C2A72-3A4A-471d-98B5-E3A8CFA4A2BF}"));
            // No Session owns this tool, so TerminateTool is called here rather than by a Dispose.
            commands.TerminateTool();
        }

        [Fact]
        public void StartOnADraft_ShowsTheStandards_TheClassesAsButtons_AndTheTableOfTheChosenClassAndType()
        {
            using (var s = new Session())
            {
                // Options writes LastIsoLengthM and initialises again, so the form opens on ISO
                // 2768-1, lengths, class index 1; that is m of f, m, c, v, hence its asterisk.
                s.Options(Session.LastIsoLengthM);
                s.Draft();
                s.Start();
                Assert.Equal("General Tolerances", Session.Form.Text);
                Assert.Equal(new[] { "ISO 2768-1" }, Session.Standards.Items.Cast<string>());
                Assert.Equal("ISO 2768-1", Session.Standards.SelectedItem);
                Assert.Equal("Lengths", Session.TableType);
                Assert.Equal(new[] { "f (fine)", "m (medium)*", "c (coarse)", "v (very coarse)" }, Session.Classes);
                // Each row is range, then one deviation per class; "-" marks a class with no value
                // for that range, e.g. f from 2000 to 4000.
                Assert.Equal(new[]
                {
                    "0.5 - 3|±0.05|±0.1|±0.2|-", "3 - 6|±0.05|±0.1|±0.3|±0.5", "6 - 30|±0.1|±0.2|±0.5|±1", "30 - 120|±0.15|±0.3|±0.8|±1.5",
                    "120 - 400|±0.2|±0.5|±1.2|±2.5", "400 - 1000|±0.3|±0.8|±2|±4", "1000 - 2000|±0.5|±1.2|±3|±6", "2000 - 4000|-|±2|±4|±8",
                }, Session.Rows);
                Assert.Equal(Prompt, s.App.StatusBar);
                Assert.Empty(s.Messages);
            }
        }

        [Fact]
        public void ClickingDimensions_GivesThemTheirTablesDeviation_AltClickRemovesIt_RightClickEnds()
        {
            using (var s = new Session())
            {
                s.Options(Session.LastIsoLengthM);
                s.Draft();
                s.Start();
                // L25 is 25 mm and falls in 6 - 30, where class m gives ±0.2, written as
                // Unilateral +0.2 -0.2; HighlightedRow 2 is that third row.
                s.Click("L25");
                Assert.Equal("Unilateral +0.2 -0.2", s.Tolerance("L25"));
                Assert.Equal(2, Session.HighlightedRow);

                // A radial dimension switches the grid to the radii table: 4 mm lies in 3 - 6,
                // where m gives ±0.5.
                s.Click("R4");
                Assert.Equal("Unilateral +0.5 -0.5", s.Tolerance("R4"));
                Assert.Equal("Radii, chamfers", Session.TableType);
                Assert.Equal(new[] { "0.5 - 3|±0.2|±0.2|±0.4|±0.4", "3 - 6|±0.5|±0.5|±1|±1", "6 - Infinity|±1|±1|±2|±2" }, Session.Rows);
                Assert.Equal(new[] { "f (fine)", "m (medium)*", "c (coarse)", "v (very coarse)" }, Session.Classes);

                // A diameter is looked up in the lengths table again: 8 mm in 6 - 30 gives ±0.2
                // under m.
                s.Click("D8");
                Assert.Equal("Unilateral +0.2 -0.2", s.Tolerance("D8"));
                Assert.Equal("Lengths", Session.TableType);

                // The angular dimension is left at Default, and the no-table sentence is put
                // before the prompt.
                s.Click("A30");
                Assert.Equal("Default", s.Tolerance("A30"));
                Assert.Equal("The standard has no table for this kind of dimension. " + Prompt, s.App.StatusBar);

                // Shift 4 is Alt; L25 keeps its +0.2 -0.2 values but its display type becomes
                // TypeNominal, and the status bar returns to the bare prompt.
                s.Click("L25", 1, 4);
                Assert.Equal("TypeNominal +0.2 -0.2", s.Tolerance("L25"));
                Assert.Equal(Prompt, s.App.StatusBar);

                // Button 2 is the right button: it ends the command, closes the form and clears
                // the status bar.
                s.Click("L25", 2);
                Assert.Null(s.App.RunningCommand);
                Assert.Null(Session.Form);
                Assert.Equal("", s.App.StatusBar);
            }
        }

        [Fact]
        public void OnAPart_ItsHiddenPmiDimensionsAreShownWhileTheCommandRuns_AndGetTheirDeviations()
        {
            using (var s = new Session())
            {
                s.Options(Session.LastIsoLengthM);
                // The part's PMI dimensions start hidden; starting the command shows them and
                // ending it hides them again.
                s.Open("Part", "<PMI ShowDimensions=\"false\"/>" + Session.Dim("P25", 0.025, "Linear", "PMI=\"true\"")
                    + Session.Dim("P2", 0.002, "Radial", "PMI=\"true\""), "Part.par");
                s.Start();
                Assert.True(s.Doc.PMI.ShowDimensions);
                s.Click("P25");
                s.Click("P2");
                // P25 (25 mm in 6 - 30) and P2 (a 2 mm radius in 0.5 - 3) both get ±0.2 under
                // class m.
                Assert.Equal(new[] { "Unilateral +0.2 -0.2", "Unilateral +0.2 -0.2" }, new[] { s.Tolerance("P25"), s.Tolerance("P2") });
                s.Click("P25", 2);
                Assert.False(s.Doc.PMI.ShowDimensions);
                Assert.Null(s.App.RunningCommand);
            }
        }

        [Fact]
        public void SaveWritesTheStandardIntoTheSheet_TheNextStartShowsIt_ClearRemovesIt()
        {
            using (var s = new Session())
            {
                s.Options(Session.LastIsoLengthM);
                string file = s.Draft();
                s.Start();
                // The handler stores the chosen standard in the document; Doc.Save then writes it
                // to the file that is read back below.
                Session.Handle("SaveToleranceStandard_Click");
                Assert.Equal("Saved: ISO 2768-m", Session.Status);
                s.Doc.Save();
                Session.Form.Close();
                Assert.Null(s.App.RunningCommand);

                XElement sheet = XDocument.Load(file).Root.Element("Sheet");
                // The sheet's attribute set holds its own Key as SheetID, the standard, its
                // display name and class index 1 (m); the document property holds the display name
                // too.
                Assert.Equal(new[] { "SheetID=" + (string)sheet.Attribute("Key"), "SheetName=Sheet1", "ToleranceStandard=ISO 2768-1",
                    "ToleranceStandardDisplay=ISO 2768-m", "ToleranceClass0=1" },
                    sheet.Element("AttributeSet").Elements().Select(a => a.Attribute("Name").Value + "=" + a.Attribute("Value").Value));
                Assert.Equal("ISO 2768-m", (string)XDocument.Load(file).Root.Element("PropertySet").Element("Property").Attribute("Value"));

                // The second start reads the stored standard back from the open document; Clear
                // then removes every Tolerance attribute and the property.
                s.Start();
                Assert.Equal("Saved: ISO 2768-m", Session.Status);
                Session.Handle("ClearToleranceStandard_Click");
                Assert.Equal("", Session.Status);
                Assert.DoesNotContain(s.Doc.Root.Descendants("Attribute"), a => ((string)a.Attribute("Name")).StartsWith("Tolerance"));
                Assert.Empty(s.Doc.Root.Descendants("Property"));
            }
        }

        [Fact]
        public void PinAndPlaceAreKept_AKeyPressEndsTheCommand_TerminateToolWritesTheOptions()
        {
            using (var s = new Session())
            {
                s.Options(Session.LastIsoLengthM);
                s.Draft();
                s.Start();
                FormTolerances form = Session.Form;
                Assert.False(Session.Field<ToolStripMenuItem>(form, "WindowFloat").Checked);
                // The Float menu item starts unchecked; one click checks it, and the form is then
                // moved so that both values can be seen in the options later.
                Session.Field<ToolStripMenuItem>(form, "WindowFloat").PerformClick();
                form.Location = new System.Drawing.Point(300, 200);
                // A typed key as Windows Forms delivers it: WM_CHAR to the focused control's window procedure.
                Control focused = form.ActiveControl;
                typeof(Control).GetMethod("WndProc", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance)
                    .Invoke(focused, new object[] { Message.Create(focused.Handle, 0x0102, (IntPtr)'x', IntPtr.Zero) });
                // The typed key alone ends the command and closes the form.
                Assert.Null(s.App.RunningCommand);
                Assert.Null(Session.Form);

                s.Tool.TerminateTool();
                XElement options = XDocument.Load(s.OptionsFile).Root.Element("ToolPrivateOptions");
                // Point(300, 200) is X 300 and Y 200, so FormTolerancesLeft holds 300 and
                // FormTolerancesTop holds 200.
                Assert.Equal(new[] { "true", "200", "300", "ISO 2768-1", "Length", "1" }, new[] { "FormTolerancesFloating", "FormTolerancesTop",
                    "FormTolerancesLeft", "LastTableName", "LastDimensionType", "LastClassIndex" }.Select(n => (string)options.Element(n)));

                // Initialising again reads the options just written, so the next form opens
                // floating at the same place.
                s.Initialize();
                s.Start();
                Assert.True(Session.Field<ToolStripMenuItem>(Session.Form, "WindowFloat").Checked);
                Assert.Equal(new System.Drawing.Point(300, 200), Session.Form.Location);
            }
        }

        [Fact]
        public void NoTableFiles_TheMessageAndTheCommandEnds()
        {
            // With tables false the session's GlobalPreferences folder stays empty, so Start shows
            // one message naming it and then ends.
            using (var s = new Session(tables: false))
            {
                s.Draft();
                s.Start();
                Assert.Equal(new[] { $"No general tolerance tables (GenTol*.csv) found in '{s.Tables}'." }, s.Messages);
                Assert.Null(s.App.RunningCommand);
                Assert.Null(Session.Form);
            }
        }
    }
}
