/*
 * Checks the rules behind the CAM Modeler's jobs on the same test parts. These cover which rows
 * the filters check, how decimals apply by kind of dimension, what each calculation yields and
 * which file suffix it sets. They also cover how saved calculations return in a later session, how
 * the result file's name and folder are formed, and where the main form sits relative to Solid
 * Edge's window. Each test drives the forms through Session helpers and reads list columns, the
 * result file title or the written file's values.
 */
using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using VALRETIA.SETool.CamModeler;
using Xunit;

namespace CamModeler.Tests
{
    /// <summary>The rules the jobs rest on: filters and selection, decimals, calculations, saved calculations, file names, dialog places.</summary>
    public class RuleTests
    {
        /// <summary>
        /// The title of the result file item is the file name a save would write.
        /// </summary>
        private static Qios.DevSuite.Components.QCompositeText ResultFile(MainForm form) =>
            Session.Field<Qios.DevSuite.Components.QCompositeText>(form, "qCompositeTextResultFile");

        [Fact]
        public void Filters_SelectTheRowsThatPass_OnlySelectedTolerancesChangeInTheCamFile()
        {
            using (var s = new Session())
            {
                s.Part(Session.Body);
                s.Start();
                var form = Session.Form<MainForm>();
                // After the class filter, only B is checked. Checking D and unchecking B by hand
                // leaves D alone, gives B the calculation none and unchecks the class filter.
                Session.Activate(form, "qRibbonItemCheckClass");
                Session.List(form).Items[3].Checked = true;
                Assert.Equal(new[] { "B", "D" }, Session.Checked(form));
                Session.List(form).Items[1].Checked = false;
                Assert.Equal(new[] { "D" }, Session.Checked(form));
                Assert.Equal(new[] { "mean", "none", "", "mean" }, Session.Column(form, 6));
                Assert.False(Session.Field<Qios.DevSuite.Components.Ribbon.QRibbonItem>(form, "qRibbonItemCheckClass").Checked);

                // D now has a calculation of its own, so the tolerance filter asks before
                // overwriting. Answering No keeps the selection as it was.
                s.Run(() => Session.Activate(form, "qRibbonItemCheckTol"), DialogResult.No);
                Assert.Equal(new[] { "Dimensions have calculations of their own. Overwrite them?" }, s.Messages);
                Assert.Equal(new[] { "D" }, Session.Checked(form));

                // Only D changes in the file. A and B stay nominal at 0.05 and 0.025, and D gets
                // its mean, 8 + (0.2 - 0.1) / 2 = 8.05 mm, written as 0.00805.
                Session.Activate(form, "qRibbonItemSaveModel");
                string cam = Path.Combine(s.Folder, "Part_CAM_Mean.par");
                Assert.Equal(new[] { 0.05, 0.025, 0.00805 }, new[] { "A", "B", "D" }.Select(d => Math.Round(Session.Value(cam, d), 9)));
            }
        }

        [Fact]
        public void Decimals_AnAngleRowTakesTheAngleCounts_ALengthRowTheLengthCounts()
        {
            using (var s = new Session())
            {
                // F is an angle of π/4 radians, listed as 45 degrees.
                s.Part(Session.Dim("A", 0.05, Session.Tol) + Session.Dim("F", Math.PI / 4, Session.Tol, "Angular"));
                s.Start();
                var form = Session.Form<MainForm>();
                // Each box index equals the decimal count. Lengths show 3 decimals and their
                // tolerances 4, while angles and angle tolerances show 1.
                foreach (var (box, decimals) in new[] { ("LinPrec", 3), ("LinTolPrec", 4), ("AngPrec", 1), ("AngTolPrec", 1) })
                    Session.Field<Qios.DevSuite.Components.Ribbon.QRibbonInputBoxItem>(form, "qRibbonInputBox" + box).InputBox.SelectedIndex = decimals;
                Assert.Equal(new[] { "A|50.000 mm|0.2000|-0.1000", "F|45.0 °|0.2|-0.1" }, Session.Rows(form).Select(r => string.Join("|", r[0], r[1], r[3], r[4])));
            }
        }

        [Fact]
        public void Calculations_GiveTheCamValues_AndTheAutomaticSuffixFollowsThem()
        {
            using (var s = new Session())
            {
                s.Part(Session.Body);
                s.Start();
                var form = Session.Form<MainForm>();
                // Minimum subtracts the lower deviation (50 - 0.1 = 49.9, 8 - 0.1 = 7.9, and B's
                // lower deviation is 0), and the automatic suffix becomes Minimum. NOP yields the
                // nominal values.
                Session.Field<RadioButton>(form, "radioButtonMin").PerformClick();
                Assert.Equal(new[] { "49.9000 mm", "25.0000 mm", "", "7.9000 mm" }, Session.Column(form, 7));
                Assert.Equal("Part_CAM_Minimum.par", ResultFile(form).Title);
                Session.Field<RadioButton>(form, "radioButtonNOP").PerformClick();
                Assert.Equal(new[] { "50.0000 mm", "25.0000 mm", "", "8.0000 mm" }, Session.Column(form, 7));
                Session.Field<RadioButton>(form, "radioButtonMax").PerformClick();
                Assert.Equal("Part_CAM_Maximum.par", ResultFile(form).Title);
                // Picking entry 3 (minimum) for D while the others stay maximum makes the
                // calculations differ, so the suffix becomes Mixed.
                Session.PickCalculation(form, 3, 3);
                Assert.Equal("Part_CAM_Mixed.par", ResultFile(form).Title);

                Session.Activate(form, "qRibbonItemSaveModel");
                string cam = Path.Combine(s.Folder, "Part_CAM_Mixed.par");
                // A and B at maximum give 50.2 and 25.021 mm, and D at minimum gives 7.9 mm, all
                // written in metres.
                Assert.Equal(new[] { 0.0502, 0.025021, 0.0079 }, new[] { "A", "B", "D" }.Select(d => Math.Round(Session.Value(cam, d), 9)));
            }
        }
    
        [Fact]
        public void SavedCalculations_StayInThePartFile_AndTheNextSessionUsesThem()
        {
            string part;
            using (var s = new Session())
            {
                part = s.Part(Session.Body);
                s.Start();
                var form = Session.Form<MainForm>();
                // Saving the document keeps the PBUCAMAction sets in the part file, which the
                // second session opens anew.
                Session.PickCalculation(form, 0, 1);
                Session.Activate(form, "qRibbonItemSaveCalculations");
                form.Close();
                s.Doc.Save();
            }
            using (var s = new Session("<ShowInfoForm>true</ShowInfoForm>"))
            {
                s.App.Documents.Open(part);
                s.Start();
                // Saved calculations replace the default, and the filter is reported as the user's
                // choice. Generating then uses A at maximum (0.0502) and B and D at mean.
                Assert.Contains("Calculation: as saved in the part\nFilter: chosen by the user\n", Session.Field<TextBox>(Session.Form<InfoDialog>(), "tbxInfo").Text);
                Session.Field<Button>(Session.Form<InfoDialog>(), "btnGenerateCAM").PerformClick();
                string cam = Path.Combine(Path.GetDirectoryName(part), "Part_CAM_Mean.par");
                Assert.Equal(new[] { 0.0502, 0.0250105, 0.00805 }, new[] { "A", "B", "D" }.Select(d => Math.Round(Session.Value(cam, d), 9)));
            }
        }

        [Fact]
        public void FileName_FollowsSuffixAndFileType_TheFolderIsThePartsOrAnExistingChosenOne()
        {
            using (var s = new Session())
            {
                s.Part(Session.Body);
                s.Start();
                var form = Session.Form<MainForm>();
                // Suffix entry 1 takes the typed suffix once its box is left. Entry 2 drops the
                // suffix, and file type entry 8 gives the .stp extension.
                Session.Field<ComboBox>(form, "cboFileSuffix").SelectedIndex = 1;
                var suffix = Session.Field<TextBox>(form, "tbxUserFileSuffix");
                suffix.Text = "Mill";
                Session.Leave(suffix);
                Assert.Equal("Part_CAM_Mill.par", ResultFile(form).Title);
                Session.Field<ComboBox>(form, "cboFileSuffix").SelectedIndex = 2;
                Session.Field<ComboBox>(form, "cboFileTypes").SelectedIndex = 8;
                Assert.Equal("Part_CAM.stp", ResultFile(form).Title);

                // With the part's folder switched off, a folder that does not exist is cleared on
                // leaving the box. An existing folder is kept and receives the saved file as its
                // only file.
                Session.Field<CheckBox>(form, "cbxSaveToSamePath").Checked = false;
                var folder = Session.Field<TextBox>(form, "tbxOutPath");
                folder.Text = Path.Combine(s.Folder, "missing");
                Session.Leave(folder);
                Assert.Equal("", folder.Text);
                string output = Directory.CreateDirectory(Path.Combine(s.Folder, "out")).FullName;
                folder.Text = output;
                Session.Leave(folder);
                Session.Activate(form, "qRibbonItemSaveModel");
                Assert.Equal(new[] { "Part_CAM.stp" }, Directory.GetFiles(output).Select(Path.GetFileName));
            }
        }

        [Fact]
        public void DialogPlace_ComesFromTheOptions_DockedToSolidEdgesWindowOrFloating_AndIsStoredAtTheEnd()
        {
            using (var s = new Session())
            using (var window = new Form { StartPosition = FormStartPosition.Manual, Location = new System.Drawing.Point(100, 80), Size = new System.Drawing.Size(900, 700) })
            {
                window.Show();
                // The form's place is reckoned from the window whose handle the application
                // reports.
                s.App.HWnd = (int)window.Handle;
                var options = ((MyProgramOptions)VALRETIA.SETool.CamModeler.VALRETIATool.ToolOptions).PrivateConfig;
                // The stored offsets 40 and 60 are added to the window's place at (100, 80),
                // giving (140, 140), and the window owns the docked form.
                options.Left = 40;
                options.Top = 60;
                s.Part(Session.Body);
                s.Start();
                var form = Session.Form<MainForm>();
                Assert.Equal(new System.Drawing.Point(140, 140), form.Location);
                Assert.Same(window, form.Owner);

                form.Location = new System.Drawing.Point(150, 170);
                // Float drops the owner. Closing stores the form's own screen place (150, 170) and
                // sets the floating flag.
                Session.Activate(form, "qRibbonFloat");
                Assert.Null(form.Owner);
                form.Close();
                Assert.Equal(new[] { 150, 170 }, new[] { options.Left, options.Top });
                Assert.True(options.FormFloating);

                // A stored left of 5000 is not used as it stands; the floating form starts at (10,
                // 120).
                options.Left = 5000;
                s.Start();
                Assert.Equal(new System.Drawing.Point(10, 120), Session.Form<MainForm>().Location);
            }
        }
    }
}
