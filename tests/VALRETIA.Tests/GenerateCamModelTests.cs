/*
 * Runs GenerateCamModel's Program.Main in-process, through reflection, on parts written to
 * temporary folders, and captures console output, errors and Environment.ExitCode. The tests check
 * the values in the written CAM file, the messages for each kind of bad input, and the exit code.
 * They also check that the input file is unchanged and that no extra files are left behind. Errors
 * is one static writer that is cleared at the start of each run. Run restores the console and
 * resets the exit code, so nothing carries over from one run to the next.
 */
using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Xml.Linq;
using Xunit;

namespace VALRETIA.Tests
{
    /// <summary>The jobs of GenerateCamModel, run as a user runs it: Program.Main with the command line's arguments.</summary>
    public class GenerateCamModelTests
    {
        private static readonly StringWriter Errors = new StringWriter();

        /// <summary>
        /// Returns the exit code as Main left it, and stdout followed by stderr in one string, so
        /// tests can search both.
        /// </summary>
        private static (int exitCode, string output) Run(params string[] args)
        {
            var output = new StringWriter();
            TextWriter oldOut = Console.Out, oldError = Console.Error;
            Errors.GetStringBuilder().Clear();
            Console.SetOut(output);
            Console.SetError(Errors);
            try
            {
                // Main is private and static. An exception thrown inside it comes out of Invoke
                // wrapped in TargetInvocationException, after the finally block has run.
                typeof(GenerateCamModel.Program).GetMethod("Main", BindingFlags.NonPublic | BindingFlags.Static).Invoke(null, new object[] { args });
                return (Environment.ExitCode, output + Errors.ToString());
            }
            finally
            {
                // Without this reset, a code of 1 left by one run would show up in the next test's
                // result.
                Environment.ExitCode = 0;
                Console.SetOut(oldOut);
                Console.SetError(oldError);
            }
        }

        /// <summary>
        /// A hole of 8 mm with a unit tolerance of +0.1/0 mm; its mean makes 8.05 mm.
        /// </summary>
        private const string Toleranced =
            "<Model><Hole Name=\"Hole 1\" SystemName=\"Hole_1\"><HoleData HoleDiameter=\"0.008\" IsHoleDiameterToleranceApplied=\"1\" " +
            "HoleDiameterToleranceType=\"UnitTolerance\" HoleDiameterUnitToleranceUpper=\"0.0001\" HoleDiameterUnitToleranceLower=\"0\"/></Hole></Model>";

        /// <summary>
        /// Means: Length 80 + (0.2 − 0.1) / 2 = 80.05 mm. Width 40 + 0.025 = 40.025 mm. Bore, 25 mm
        /// H7 (+0.021/0), becomes 25.0105 mm. Height has no tolerance and stays at 30 mm.
        /// </summary>
        private static string TolerancedDims() =>
            Parts.Dim("Length", 0.08, "DisplayType=\"Unilateral\" UpperTolerance=\"+0.2\" LowerTolerance=\"-0.1\"") +
            Parts.Dim("Width", 0.04, "DisplayType=\"Limit\" UpperTolerance=\"+0.05\" LowerTolerance=\"0\"") +
            Parts.Dim("Bore", 0.025, "DisplayType=\"ToleranceClass\" HoleClass=\"H7\"", "CircularDiameter") +
            Parts.Dim("Height", 0.03);

        [Fact]
        public void TolerancedPart_GivesCamModelAtMidTolerance_InputUnchanged()
        {
            string dir = Parts.NewFolder();
            string input = Parts.Write(dir, "Bracket.par", Toleranced + TolerancedDims());
            byte[] before = File.ReadAllBytes(input);

            // -v asks for the summary and change lines that are checked below.
            var (exitCode, output) = Run("-f", input, "-o", Path.Combine(dir, "cam.par"), "-v");

            Assert.Equal(0, exitCode);
            Assert.Equal(before, File.ReadAllBytes(input));
            Assert.Contains("Total dimensions          = 5", output);
            // Height, untoleranced, is the one value left unchanged.
            Assert.Contains("Changing Dimension        = 4", output);
            // The old value is shown with 2 decimals and the new one with 4.
            Assert.Contains("Change Length from 80.00 mm to 80.0500 mm", output);
            // The temporary working copy is removed once the output is written.
            Assert.False(File.Exists(Path.Combine(dir, "CAM_Temp.par")));
            XDocument cam = XDocument.Load(Path.Combine(dir, "cam.par"));
            Assert.Equal(0.08005, Parts.Value(Parts.Element(cam, "Length")), 9);
            Assert.Equal(0.040025, Parts.Value(Parts.Element(cam, "Width")), 9);
            Assert.Equal(0.0250105, Parts.Value(Parts.Element(cam, "Bore")), 9);
            Assert.Equal(0.03, Parts.Value(Parts.Element(cam, "Height")), 9);
            XElement holeData = cam.Descendants("HoleData").Single();
            Assert.Equal(0.00805, Parts.Value(holeData, "HoleDiameter"), 9);
            // The CAM model drops the tolerances: the hole's tolerance flag is turned off, and the
            // dimensions' tolerance and class attributes are left empty.
            Assert.Equal("0", (string)holeData.Attribute("IsHoleDiameterToleranceApplied"));
            Assert.Equal("", (string)Parts.Element(cam, "Length").Attribute("UpperTolerance"));
            Assert.Equal("", (string)Parts.Element(cam, "Bore").Attribute("HoleClass"));
            // The original nominal, 80 mm, is kept in a NominalValue attribute on the changed
            // dimension.
            Assert.Equal(0.08, Parts.Value(Parts.Element(cam, "Length").Descendants("Attribute").Single(a => (string)a.Attribute("Name") == "NominalValue")), 9);
            Assert.Equal("True", (string)Parts.Element(cam, "IsCamModel").Attribute("Value"));
            // An unchanged dimension gets no attribute set.
            Assert.Null(Parts.Element(cam, "Height").Element("AttributeSet"));
        }

        [Fact]
        public void GenerateStp_WritesStpFile()
        {
            string dir = Parts.NewFolder();
            string input = Parts.Write(dir, "Bracket.par", Toleranced + TolerancedDims());

            // "-g stp" leaves only cam.stp beside the input; no cam.par is kept.
            var (exitCode, _) = Run("-f", input, "-o", Path.Combine(dir, "cam.par"), "-g", "stp");

            Assert.Equal(0, exitCode);
            Assert.Equal(new[] { "Bracket.par", "cam.stp" }, Directory.GetFiles(dir).Select(Path.GetFileName).OrderBy(n => n));
            Assert.Equal(0.08005, Parts.Value(Parts.Element(XDocument.Load(Path.Combine(dir, "cam.stp")), "Length")), 9);
        }

        [Fact]
        public void ArgumentErrors_ExitCode1()
        {
            string dir = Parts.NewFolder();
            string input = Parts.Write(dir, "Bracket.par", Toleranced);

            // A missing input, a missing output folder, no arguments at all, and an unreadable
            // file each end with exit code 1.
            var (exitCode, output) = Run("-f", Path.Combine(dir, "missing.par"), "-o", Path.Combine(dir, "cam.par"));
            Assert.Equal(1, exitCode);
            Assert.Contains("Arguments not validated:", output);
            Assert.Contains("Input PAR file not found", output);

            (exitCode, output) = Run("-f", input, "-o", Path.Combine(dir, "nofolder", "cam.par"));
            Assert.Equal(1, exitCode);
            Assert.Contains("Output directory not found", output);

            (exitCode, output) = Run();
            Assert.Equal(1, exitCode);
            Assert.Contains("MissingRequiredOptionError", output);
            // None of these failed runs leaves a file in the folder.
            Assert.Equal(new[] { "Bracket.par" }, Directory.GetFiles(dir).Select(Path.GetFileName));

            string junk = Path.Combine(Parts.NewFolder(), "Junk.par");
            File.WriteAllText(junk, "not a part");
            (exitCode, output) = Run("-f", junk, "-o", Path.Combine(dir, "cam.par"));
            Assert.Equal(1, exitCode);
            Assert.Contains("Cannot open part file", output);
        }

        [Fact]
        public void InvalidDimension_ErrorAndNoOutput()
        {
            string dir = Parts.NewFolder();
            string input = Parts.Write(dir, "Bracket.par", "<Model/>" + TolerancedDims() +
                Parts.Dim("Loose", 0.01, "Status=\"Detached\" DisplayType=\"Unilateral\" UpperTolerance=\"+0.1\" LowerTolerance=\"-0.1\""));

            var (_, output) = Run("-f", input, "-o", Path.Combine(dir, "cam.par"));

            Assert.Contains("The part has invalid dimensions: no CAM model is made.", output);
            Assert.Equal(new[] { "Bracket.par" }, Directory.GetFiles(dir).Select(Path.GetFileName));
        }

        [Fact]
        public void PartWithoutTolerances_GivesUnchangedCamModel()
        {
            string dir = Parts.NewFolder();
            string input = Parts.Write(dir, "Plain.par", "<Model/>" + Parts.Dim("Height", 0.03));

            // A part with nothing to change still gives a CAM model, with its values untouched and
            // the IsCamModel flag set.
            var (exitCode, _) = Run("-f", input, "-o", Path.Combine(dir, "cam.par"));

            Assert.Equal(0, exitCode);
            XDocument cam = XDocument.Load(Path.Combine(dir, "cam.par"));
            Assert.Equal(0.03, Parts.Value(Parts.Element(cam, "Height")), 9);
            Assert.Equal("True", (string)Parts.Element(cam, "IsCamModel").Attribute("Value"));
        }
    }
}
