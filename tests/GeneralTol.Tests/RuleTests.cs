/*
 * Tests the parts the jobs rest on, directly: GeneralToleranceData parsed from CSV text and its
 * range lookup, and parser errors as Start shows them. It also tests the standard restored from
 * the options, SavedToleranceStandard written to files and read back, and whether the command is
 * enabled for each kind of document.
 */
using System;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using SolidEdge.StandIn;
using VALRETIA.CAD.GeneralTolerances;
using VALRETIA.SETool.GeneralTol;
using Xunit;

namespace GeneralTol.Tests
{
    /// <summary>The rules the jobs rest on: the tables and their ranges, reading them, the saved standard, the command's activation.</summary>
    public class RuleTests
    {
        /// <summary>
        /// Table feeds CSV text through a StringReader so a test can hold a small table inline;
        /// Shipped instead parses a file copied into the output's GlobalPreferences folder.
        /// </summary>
        private static GeneralToleranceData Table(string csv)
        {
            var table = new GeneralToleranceData();
            table.Load(new StringReader(csv));
            return table;
        }

        private static GeneralToleranceData Shipped(string type) =>
            Table(File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "GlobalPreferences", $"GenTol_ISO2768-1_{type}.csv")));

        /// <summary>
        /// Joins the returned index with the out limits as "index:min/max"; the asserts read
        /// "-1:0/0" as not found.
        /// </summary>
        private static string Find(GeneralToleranceData table, double value, int cls) =>
            table.FindTolerance(value, cls, out double min, out double max) + ":" + min + "/" + max;

        [Fact]
        public void FindTolerance_TakesTheRangeOverItsLowerLimitUpToItsUpper_TheFirstFromItsLowerLimitOn()
        {
            GeneralToleranceData length = Shipped("Length");
            Assert.Equal("ISO 2768-1_Length", length.Key);
            Assert.Empty(length.ParserErrors);
            // Class 1 (m): 0.49 lies below every range, giving -1; 0.5 and 3 both fall in the
            // first range, index 0, ±0.1; 3.001 falls in index 1; 6.5 in index 2, ±0.2; 4000 in
            // the last, index 7, ±2; 4000.01 lies past the end.
            Assert.Equal(new[] { "-1:0/0", "0:-0.1/0.1", "0:-0.1/0.1", "1:-0.1/0.1", "2:-0.2/0.2", "7:-2/2", "-1:0/0" },
                new[] { 0.49, 0.5, 3, 3.001, 6.5, 4000, 4000.01 }.Select(v => Find(length, v, 1)));
            // A class whose cell is "-" finds nothing: v from 0.5 to 3 and f from 2000 to 4000.
            Assert.Equal(new[] { "-1:0/0", "-1:0/0" }, new[] { Find(length, 1, 3), Find(length, 3000, 0) });
            // The radial table's last range reaches to infinity, so 1e6 still finds index 2.
            Assert.Equal("2:-2/2", Find(Shipped("Radial"), 1e6, 3));
            Assert.Equal("1:-0.5/0.5", Find(Shipped("Angular"), 20, 1));
            // A deviation of "+0.2:-0.1" gives different limits: min -0.1 and max 0.2.
            Assert.Equal("0:-0.1/0.2", Find(Table("Name;N\nClasses;a\n0;1;+0.2:-0.1\n"), 1, 0));
        }

        [Fact]
        public void Load_ReportsEachLineItCannotRead_AndTheStartShowsThemWithTheTablesThereTwice()
        {
            Assert.Equal(new[] { "line 2: unknown dimension type 'Round'", "line 4: 'x' is neither a keyword nor a range",
                "line 5: 1 deviations for 2 classes", "line 6: '0.1' is no deviation", "no Name" },
                Table("Classes;a;b\nDimensionType;Round\n# comment\nx;1\n0;1;±1\n1;2;±1;0.1\n").ParserErrors);

            using (var s = new Session())
            {
                // A deviation with no sign is rejected, and the copy repeats the radial table; all
                // of this ends up in one message box.
                File.WriteAllText(Path.Combine(s.Tables, "GenTolBroken.csv"), "Name;Broken\nClasses;a\n0;1;5\n");
                File.WriteAllText(Path.Combine(s.Tables, "GenTolCopy.csv"), File.ReadAllText(Path.Combine(s.Tables, "GenTol_ISO2768-1_Radial.csv")));
                s.Draft();
                s.Start();
                string message = s.Messages.Single();
                Assert.StartsWith("Errors in the general tolerance tables:\n", message.Replace("\r", ""));
                Assert.Contains("File GenTolBroken.csv:", message);
                Assert.Contains("line 3: '5' is no deviation", message);
                Assert.Contains("The table ISO 2768-1 (Radial) of ", message);
                // Errors in the tables do not stop the command.
                Assert.NotNull(s.App.RunningCommand);
            }
        }

        [Fact]
        public void TheLastChosenStandardAndClass_AreShownAgain_AmongSeveralStandards()
        {
            using (var s = new Session())
            {
                // In the Company table 25 mm falls in 0 - 100, and class index 1 (coarse) gives
                // ±0.02, while ISO class m gives ±0.2.
                File.WriteAllText(Path.Combine(s.Tables, "GenTolCompany.csv"), "Name;Company\nDimensionType;Length\nClasses;fine;coarse\n0;100;±0.01;±0.02\n");
                foreach (string standard in new[] { "ISO 2768-1", "Company" })
                {
                    s.Options(Session.LastIsoLengthM.Replace("ISO 2768-1", standard));
                    s.Draft();
                    s.Start();
                    Assert.Equal(standard, Session.Standards.SelectedItem);
                    s.Click("L25");
                    Assert.Equal(standard == "Company" ? "Unilateral +0.02 -0.02" : "Unilateral +0.2 -0.2", s.Tolerance("L25"));
                    Session.Form.Close();
                }
            }
        }

        [Fact]
        public void SavedStandard_IsReadBackFromTheSavedFile_OnlyOnTheSheetItWasSavedOn()
        {
            using (var s = new Session())
            {
                string part = s.Open("Part", "", "Part.par");
                // The part stores the display name, the standard, class indices 2 and 0, and no
                // third class; it reads back as "2|0|".
                new SavedToleranceStandard((StandInPartDocument)s.Doc).Save("ISO 2768-c", "ISO 2768-1", 2, 0, null);
                s.Doc.Save();
                string draft = s.Open("Draft", "<Sheet Name=\"A\"/><Sheet Name=\"B\" Active=\"true\"/>", "Drawing.dft");
                new SavedToleranceStandard((StandInDraftDocument)s.Doc).Save("ISO 2768-m", "ISO 2768-1", 1, null, null);
                // Sheet C is a copy of B carrying the same attributes but a new Key, and B loses
                // Active, so after reloading no sheet is marked active.
                XElement copied = new XElement(s.Doc.Root.Elements("Sheet").Last()) { Name = "Sheet" };
                copied.SetAttributeValue("Name", "C");
                copied.SetAttributeValue("Key", "{copied}");
                s.Doc.Root.Elements("Sheet").Last().SetAttributeValue("Active", null);
                s.Doc.Root.Add(copied);
                s.Doc.Save();

                var app = new StandInApplication();
                var saved = new SavedToleranceStandard((StandInPartDocument)app.Documents.Open(part));
                saved.Read();
                Assert.Equal("ISO 2768-1|ISO 2768-c|2|0|", $"{saved.ToleranceStandard}|{saved.ToleranceStandardDisplay}|{saved.ToleranceClass0Index}|{saved.ToleranceClass1Index}|{saved.ToleranceClass2Index}");
                var doc = (StandInDraftDocument)app.Documents.Open(draft);
                saved = new SavedToleranceStandard(doc);
                saved.Read();
                // With no active sheet, Read finds no standard.
                Assert.Equal("", saved.ToleranceStandard);
                doc.Root.Elements("Sheet").ElementAt(1).SetAttributeValue("Active", "true");
                saved.Read();
                Assert.Equal("ISO 2768-m|1", saved.ToleranceStandardDisplay + "|" + saved.ToleranceClass0Index);
                // Saving all nulls clears the display name and the class index.
                saved.Save(null, null, null, null, null);
                Assert.Equal("|", saved.ToleranceStandardDisplay + "|" + saved.ToleranceClass0Index);
                app.Quit();
            }
        }

        [Fact]
        public void TheCommand_IsEnabledOnAWorkingSheetAndOnModels_NotOnABackgroundSheetOrASynchronousPart()
        {
            using (var s = new Session())
            {
                // GetUpdatedUICommand(0) returns 1 when the command is enabled and 0 when it is
                // not.
                Func<int> enabled = () => s.Tool.GetUpdatedUICommand(0);
                s.Draft();
                Assert.Equal(1, enabled());
                s.Open("Draft", "<Sheet Name=\"Background\" SectionType=\"BackgroundSection\"/>", "Background.dft");
                Assert.Equal(0, enabled());
                s.Open("Part", "", "Part.par");
                Assert.Equal(1, enabled());
                s.Open("Part", "", "Sync.par");
                // The modeling mode is changed on the already open document, and the next query
                // sees the change.
                s.Doc.Root.SetAttributeValue("ModelingMode", "Synchronous");
                Assert.Equal(0, enabled());
            }
        }
    }
}
