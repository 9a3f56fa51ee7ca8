using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using log4net.Appender;
using SolidEdge.StandIn;
using VALRETIA.SETool.CamModeler;
using VALRETIA.Tools;
using Xunit;
using Tool = VALRETIA.SETool.CamModeler.VALRETIATool;

namespace CamModeler.Tests
{
    /// <summary>The CAM Modeler's jobs, each from the tool's start as the add-in runs it.</summary>
    public class JobTests
    {
        [Fact]
        public void TheAddinsLoaderFindsInitialisesAndReadsTheTool()
        {
            // The memory appender collects log4net events so that the loader's "Found tool"
            // message can be asserted. The configuration is reset at the end so that later tests
            // do not log into it.
            var log = new MemoryAppender();
            log4net.Config.BasicConfigurator.Configure(log);
            var app = new StandInApplication();
            // ToolPath points the loader at the Tools folder beside the test binaries, where the
            // CAM Modeler assembly must be found at index 5.
            var tools = new SEAddinTools(false) { ToolPath = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Tools") };
            tools.LoadPBUSETools(app, new StandInAddIn(app, Guid.NewGuid()), new VALRETIATools_Licenses(), true, null);

            SEAddinTool tool = tools[5];
            // The tool loads initialised and enabled but not licensed. It has one command, whose
            // text, ribbon group and icon file are checked next.
            Assert.Equal("CAM Modeler (CamMod, index 5, v2, 1.0.0.0): initialised True, enabled True, licensed False, 1 commands", tool.ToString());
            Assert.Equal(new[] { "CAM Modeler", "CAM", "CamModeler.png" }, new[] { tool.Commands[0], tool.Groups[0], tool.Icons[0] });
            var commands = (Tool)tool.Tool;
            // Two environment IDs offer command 0, and a third returns null rather than an empty
            // array.
            Assert.Equal(new[] { 0 }, commands.GetEnvironmentCommands("{26618396-09d6-11d1-ba07-080036230602}"));
            Assert.Equal(new[] { 0 }, commands.GetEnvironmentCommands("{d9b0bb85-3a6c-4086-a0bb-88a1aad57a58}"));
            Assert.Null(commands.GetEnvironmentCommands("{26618395-09d6-11d1-ba07-080036230602}"));
            Assert.Contains(log.GetEvents(), e => e.RenderedMessage.StartsWith("Found tool CamMod 'CAM Modeler' in VALRETIASEToolCamModeler.dll: index 5"));
            log4net.LogManager.ResetConfiguration();
        }

        [Fact]
        public void StartCommand_MainFormListsEachToleranceWithItsValuesAndTypeIcon()
        {
            using (var s = new Session())
            {
                // Body holds dimensions A to D. E is added as 20 mm with the same +0.20/-0.10
                // tolerance as A and a formula on C, so the list shows five rows and E's last
                // column carries C*2.
                s.Part(Session.Body + Session.Dim("E", 0.02, Session.Tol + " Formula=\"C*2\""));
                s.Start();
                var form = Session.Form<MainForm>();
                Assert.Equal("CAM Modeler", form.Text);
                // Each row reads name, nominal, class, upper and lower tolerance, calculation, CAM
                // value and formula. A's mean is 50 + (0.20 - 0.10) / 2 = 50.05. B's H7 band is
                // shown rounded as 0.02, yet the mean is 25.0105, so the band is 0.021. C has no
                // tolerance, so its later columns stay empty.
                Assert.Equal(new[]
                {
                    "A|50.00 mm||0.20|-0.10|mean|50.0500 mm|", "B|25.00 mm|H7|0.02|0.00|mean|25.0105 mm|", "C|10.00 mm||||||",
                    "D|8.00 mm||0.20|-0.10|mean|8.0500 mm|", "E|20.00 mm||0.20|-0.10|mean|20.0500 mm|C*2",
                }, Session.Rows(form).Select(r => string.Join("|", r)));
                // Only D's row takes image 1; every other row shows image 0.
                Assert.Equal(new[] { 0, 0, 0, 1, 0 }, Session.Field<ListView>(form, "listViewNF1").Items.Cast<ListViewItem>().Select(i => i.ImageIndex));
                Assert.Equal("CAM Modeler: choose the dimensions and their calculation", s.App.StatusBar);
                // Without the ShowInfoForm option, and with usable dimensions present, the start
                // goes straight to MainForm and no message appears.
                Assert.Null(Session.Form<InfoDialog>());
                Assert.Empty(s.Messages);
            }
        }

        [Fact]
        public void StartCommand_InfoDialogSummarises_WhenTheOptionIsSetOrNothingIsUsable()
        {
            // The string passed to Session is option XML; setting ShowInfoForm makes the start
            // open InfoDialog instead of MainForm.
            using (var s = new Session("<ShowInfoForm>true</ShowInfoForm>"))
            {
                s.Part(Session.Body + Session.Dim("E", 0.02, Session.Tol + " Formula=\"C*2\""));
                s.Start();
                var info = Session.Form<InfoDialog>();
                Assert.Null(Session.Form<MainForm>());
                // These are the counts for the same five dimensions. C alone lacks both tolerance
                // and class, so 4 of 5 are usable. A, D and E carry a tolerance, B a class and E a
                // formula.
                Assert.Equal("Dimensions: 5, of them usable for CAM: 4\nWith tolerance: 3, with class: 1, with formula: 1\n\n" +
                             "Calculation: mean\nFilter: dimensions with a class or a tolerance\nSynchronous dimensions: no\n" +
                             "Decimals of lengths: 4, of angles: 4\n", Session.Field<TextBox>(info, "tbxInfo").Text);
                Assert.Equal("Unmanaged part: the CAM model is a new file", Session.Field<StatusStrip>(info, "statusStrip1").Items[0].Text);
                Assert.Equal("CAM Modeler: make the CAM model or show the dimensions", s.App.StatusBar);
            }
            // In the second case the part holds only the untoleranced C. Nothing is usable, so the
            // dialog opens even without the option, leads with the reason and disables generation.
            using (var s = new Session())
            {
                s.Part(Session.Dim("C", 0.01));
                s.Start();
                var info = Session.Form<InfoDialog>();
                Assert.StartsWith("No dimension with a tolerance or a class can be used.\n\nDimensions: 1, of them usable for CAM: 0", Session.Field<TextBox>(info, "tbxInfo").Text);
                Assert.False(Session.Field<Button>(info, "btnGenerateCAM").Enabled);
            }
        }
    
        [Fact]
        public void SaveModel_EndsTheCommand_AndThePostActionWritesTheCamFileBesideThePart()
        {
            using (var s = new Session())
            {
                string part = s.Part(Session.Body);
                s.Start();
                var form = Session.Form<MainForm>();
                // The comment is typed and the box is left, as a user would do, before saving. The
                // text must then reach the CAM file as its CAM Comment property.
                var comment = Session.Field<Qios.DevSuite.Components.QCompositeItemInputBox>(form, "qCompositeItemInputBoxComment").InputBox;
                comment.Text = "for the mill";
                Session.Leave(comment);
                Session.Activate(form, "qRibbonItemSaveModel");

                // The CAM file is named after the part plus _CAM and the calculation, which is
                // Mean by default, and it lies in the part's folder.
                string cam = Path.Combine(s.Folder, "Part_CAM_Mean.par");
                Assert.True(File.Exists(cam));
                // CAM values are the means in metres, so 50.05 mm becomes 0.05005. C has no
                // tolerance and keeps its nominal 0.01, while the part itself still has A at 0.05.
                Assert.Equal(0.05005, Session.Value(cam, "A"), 9);
                Assert.Equal(0.0250105, Session.Value(cam, "B"), 9);
                Assert.Equal(0.01, Session.Value(cam, "C"), 9);
                Assert.Contains("<Property Name=\"CAM Comment\" Value=\"for the mill\" />", File.ReadAllText(cam));
                Assert.Equal(0.05, Session.Value(part, "A"), 9);
                // Saving ends the command: the form is gone, no command runs, the part is active
                // again and the status bar is empty.
                Assert.Null(Session.Form<MainForm>());
                Assert.Null(s.App.RunningCommand);
                Assert.Equal(part, ((StandInDocument)s.App.ActiveDocument).FullName);
                Assert.Equal("", s.App.StatusBar);
                Assert.Empty(s.Messages);
            }
        }
    
        [Fact]
        public void MainForm_FiltersCalculationsDecimalsAndDisplayOptionsChangeTheList_ARowHighlightsItsDimension()
        {
            using (var s = new Session())
            {
                s.Part(Session.Body);
                s.Start();
                var form = Session.Form<MainForm>();
                // The default filter checks each dimension with a tolerance or a class, so C is
                // left out. The two ribbon filters narrow this to class only (B) or tolerance only
                // (A and D).
                Assert.Equal(new[] { "A", "B", "D" }, Session.Checked(form));
                Session.Activate(form, "qRibbonItemCheckClass");
                Assert.Equal(new[] { "B" }, Session.Checked(form));
                Session.Activate(form, "qRibbonItemCheckTol");
                Assert.Equal(new[] { "A", "D" }, Session.Checked(form));

                // Max adds the upper deviation: 50 + 0.2 = 50.2 and 25 + 0.021 = 25.021.
                // PickCalculation then gives row 0 the picker's entry 3, which the asserts show as
                // minimum: 50 - 0.1 = 49.9.
                Session.Field<RadioButton>(form, "radioButtonMax").PerformClick();
                Assert.Equal(new[] { "50.2000 mm", "25.0210 mm", "", "8.2000 mm" }, Session.Column(form, 7));
                Session.PickCalculation(form, 0, 3);
                Assert.Equal(new[] { "minimum", "maximum", "", "maximum" }, Session.Column(form, 6));
                Assert.Equal("49.9000 mm", Session.Column(form, 7)[0]);

                // The box index equals the decimal count here: 3 decimals for shown values and 1
                // for CAM values. With units off, the mm suffix is dropped.
                Session.Field<Qios.DevSuite.Components.Ribbon.QRibbonInputBoxItem>(form, "qRibbonInputBoxLinPrec").InputBox.SelectedIndex = 3;
                Session.Field<Qios.DevSuite.Components.Ribbon.QRibbonInputBoxItem>(form, "qRibbonInputBoxOutLinPrec").InputBox.SelectedIndex = 1;
                Session.Field<CheckBox>(form, "cbxShowUnits").Checked = false;
                Assert.Equal(new[] { "50.000", "25.000", "10.000", "8.000" }, Session.Column(form, 2));
                Assert.Equal(new[] { "49.9", "25.0", "", "8.2" }, Session.Column(form, 7));
                // With all dimensions off, only checked rows remain, which after the tolerance
                // filter are A and D. The icon size option switches to 32-pixel images.
                Session.Field<CheckBox>(form, "cbxShowAllDims").Checked = false;
                Assert.Equal(new[] { "A", "D" }, Session.Column(form, 1));
                Session.Field<CheckBox>(form, "cbxIconSize").Checked = true;
                Assert.Equal(32, Session.List(form).SmallImageList.ImageSize.Width);

                // Row 1 is now D. Selecting it and pumping messages lets the form draw that
                // dimension in the document's first highlight set with the asserted colour.
                Session.List(form).Items[1].Selected = true;
                Application.DoEvents();
                var highlight = (StandInHighlightSet)s.Doc.HighlightSets.Item(1);
                Assert.Equal("D", ((StandInDimension)highlight.Drawn.Single()).Name);
                Assert.Equal(0x0000FF, highlight.Color);
            }
        }
    
        [Fact]
        public void SaveCalculationsWritesThemIntoThePart_TheNextStartShowsThem_ClearRemovesThem()
        {
            using (var s = new Session())
            {
                s.Part(Session.Body);
                s.Start();
                var form = Session.Form<MainForm>();
                // Entry 1 sets A to maximum. Saving writes a PBUCAMAction attribute set under each
                // checked dimension, matched here by the parent's SystemName.
                Session.PickCalculation(form, 0, 1);
                Session.Activate(form, "qRibbonItemSaveCalculations");
                Assert.Equal(new[] { "SA", "SB", "SD" }, s.Doc.Root.Descendants("AttributeSet").Where(a => (string)a.Attribute("Name") == "PBUCAMAction")
                    .Select(a => (string)a.Parent.Attribute("SystemName")));
                form.Close();

                // Restarting reads the sets back: A is maximum, B and D are mean. Clearing deletes
                // every attribute set, and the rows return to the default mean.
                s.Start();
                form = Session.Form<MainForm>();
                Assert.Equal(new[] { "maximum", "mean", "", "mean" }, Session.Column(form, 6));
                Assert.Equal(new[] { "nominal", "nominal", "", "nominal" }, Session.Column(form, 0));
                Session.Activate(form, "qRibbonItemClearCalculations");
                Assert.Empty(s.Doc.Root.Descendants("AttributeSet"));
                Assert.Equal(new[] { "mean", "mean", "", "mean" }, Session.Column(form, 6));
            }
        }

        [Fact]
        public void InPlace_WithTeamcenterLoggedOn_PerformSetsTheCamValues_RestoreTheNominalOnes()
        {
            // A workspace path given to Session makes the part count as managed, and the status
            // strip names the folder's last part.
            string workspace = Path.Combine(Path.GetTempPath(), "cammodeler-tests", "Workspace1");
            using (var s = new Session(teamcenter: workspace))
            {
                s.Part(Session.Dim("A", 0.05, Session.Tol) + Session.Dim("B", 0.025, Session.Fit));
                s.Start();
                var form = Session.Form<MainForm>();
                Assert.Equal("Teamcenter (Workspace1)", Session.Field<StatusStrip>(form, "statusStripMainForm").Items[0].Text);
                // Perform writes the mean CAM values into the open part itself and adds an
                // IsCamModel attribute under Model, which enables Restore. Restore writes the
                // nominal values back and leaves no attribute set.
                Session.Activate(form, "qRibbonItemPerform");
                Func<string, double> value = name => ((StandInDimension)((StandInVariables)s.Doc.Variables).Translate(name)).Value;
                Assert.Equal(new[] { 0.05005, 0.0250105 }, new[] { value("A"), value("B") });
                Assert.Contains(s.Doc.Root.Element("Model").Descendants("Attribute"), a => (string)a.Attribute("Name") == "IsCamModel");
                Assert.True(Session.Field<Qios.DevSuite.Components.Ribbon.QRibbonItem>(form, "qRibbonItemRestore").Enabled);
                Session.Activate(form, "qRibbonItemRestore");
                Assert.Equal(new[] { 0.05, 0.025 }, new[] { value("A"), value("B") });
                Assert.Empty(s.Doc.Root.Descendants("AttributeSet"));
                form.Close();

                // With the cache folder cleared, the same start reports an unmanaged part again.
                s.App.Teamcenter.CacheFolder = null;
                s.Start();
                Assert.Equal("Unmanaged part: the CAM model is a new file", Session.Field<StatusStrip>(Session.Form<MainForm>(), "statusStripMainForm").Items[0].Text);
            }
        }

        [Fact]
        public void InfoDialog_GenerateWritesTheCamFile_ShowOpensTheMainForm_AbortChangesNothing()
        {
            using (var s = new Session("<ShowInfoForm>true</ShowInfoForm>"))
            {
                // The part's text is kept so that the Abort step can later prove the file
                // unchanged.
                string part = s.Part(Session.Body), content = File.ReadAllText(part);
                string cam = Path.Combine(s.Folder, "Part_CAM_Mean.par");
                s.Start();
                // Generate writes the Mean CAM file straight from the dialog and ends the command.
                Session.Field<Button>(Session.Form<InfoDialog>(), "btnGenerateCAM").PerformClick();
                Assert.Equal(0.05005, Session.Value(cam, "A"), 9);
                Assert.Null(s.App.RunningCommand);

                // The CAM file is deleted so that the Abort step can show that no file gets
                // written.
                File.Delete(cam);
                s.Start();
                // Show replaces the dialog with MainForm, which must be closed before the next
                // start.
                Session.Field<Button>(Session.Form<InfoDialog>(), "btnShowDialog").PerformClick();
                Assert.NotNull(Session.Form<MainForm>());
                Assert.Null(Session.Form<InfoDialog>());
                Session.Form<MainForm>().Close();

                s.Start();
                Session.Field<Button>(Session.Form<InfoDialog>(), "btnAbort").PerformClick();
                Assert.Null(s.App.RunningCommand);
                Assert.False(File.Exists(cam));
                Assert.Equal(content, File.ReadAllText(part));
                // Abort ends the command without writing a CAM file, without changing the part
                // file and without marking the document dirty.
                Assert.False(s.Doc.Dirty);
            }
        }

        [Fact]
        public void ANonPartDocumentOrNoDocument_GetTheirMessages()
        {
            using (var s = new Session())
            {
                string draft = Path.Combine(s.Folder, "Drawing.dft");
                // A draft document makes Start refuse with the first message, and no command runs.
                File.WriteAllText(draft, "<SolidEdgeDocument Type=\"Draft\"/>");
                s.App.Documents.Open(draft);
                s.Start();
                Assert.Null(s.App.RunningCommand);
                // Calling StartCommand directly with a null document reference yields the second
                // message, and no form may be left visible.
                s.Run(() => { object none = null; s.Tool.StartCommand(0, ref none); });
                Assert.Equal(new[] { "Not implemented for this document type", "Keine Referenz auf SE Document" }, s.Messages);
                Assert.DoesNotContain(Application.OpenForms.Cast<Form>(), f => f.Visible);
            }
        }
    }
}
