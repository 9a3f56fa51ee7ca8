using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using SolidEdge.StandIn;
using SolidEdgeFrameworkSupport_VALRETIA;
using VALRETIA.SETool.CamModeler;
using VALRETIA.SETool.CamModeler.CAM;
using VALRETIA.SETool.CamModeler.Converter;
using VALRETIA.SETool.CamModeler.View;
using VALRETIA.SETool.Common;
using VALRETIA.SolidEdge.Basic;
using Xunit;
using Calc = VALRETIA.SETool.CamModeler.ToolOptionValues.ETypeOfCalculation;

namespace VALRETIA.Tests
{
    /// <summary>The rules the CAM model rests on: values, units, tolerance readers, fit classes, attributes, file names, counts, options.</summary>
    public class CamLibraryTests
    {
        /// <summary>
        /// The classes table is expected beside the test assembly; FitClasses points
        /// SEDimToleranceInfo.SEClassesFile at it and restores it after trying a missing file.
        /// </summary>
        private static readonly string ClassesFile = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ISO286Classes.txt");

        /// <summary>
        /// Each call writes Part.par into its own new folder and opens it, so no two tests share a
        /// part file.
        /// </summary>
        private static StandInPartDocument Part(string body) => Parts.Open(Parts.Write(Parts.NewFolder(), "Part.par", body));

        /// <summary>
        /// Translate finds the variable by its display name; the cast throws if that name is not a
        /// Dimension.
        /// </summary>
        private static Dimension Dim(StandInPartDocument doc, string name) => (Dimension)((StandInVariables)doc.Variables).Translate(name);

        /// <summary>
        /// With no dictionary passed, the reader starts from an empty one; passing another reader's
        /// result lets this reader add to or change those entries.
        /// </summary>
        private static Dictionary<string, ITolerance> Read(IToleranceReader reader, StandInPartDocument doc, Dictionary<string, ITolerance> tolerances = null) =>
            reader.ReadTolerances(tolerances ?? new Dictionary<string, ITolerance>(), doc, new Messages());

        [Fact]
        public void CamValue_IsMaxMeanOrMinOfTheLimits_RoundedInDisplayUnits()
        {
            // Static switch: it stays on for every later test in this process.
            SEDimToleranceInfo.ProcessUnitTolerances = true;
            var options = Parts.Options();
            // Rounding is done in display millimetres, to one decimal. Max: 50 + 0.13 = 50.13 mm
            // gives CamValue 0.05013 m, rounded to 50.1 mm, which is 0.0501 m. Mean: (0.13 − 0.07)
            // / 2 = 0.03, so 50.03 mm rounds to 50.0 mm. Min: 49.93 mm rounds to 49.9 mm.
            options.ModelConfig.RoundLinToDecimals = 1;
            var doc = Part("<Model/>" + Parts.Dim("A", 0.05, "DisplayType=\"Unilateral\" UpperTolerance=\"+0.13\" LowerTolerance=\"-0.07\""));
            ICamAction action = new DimTolerance(Dim(doc, "A"), options.ModelConfig, new Messages()).CamAction;

            // Each pair is { CamValue, CamRoundedValue }; noCalc leaves the nominal in both.
            var expected = new Dictionary<Calc, double[]>
            {
                [Calc.maxCalc] = new[] { 0.05013, 0.0501 },
                [Calc.meanCalc] = new[] { 0.05003, 0.05 },
                [Calc.minCalc] = new[] { 0.04993, 0.0499 },
                [Calc.noCalc] = new[] { 0.05, 0.05 },
            };
            foreach (var calc in expected)
            {
                // The same action is reused, so CamValue and CamRoundedValue must follow whichever
                // CalculationType was set last.
                action.CalculationType = calc.Key;
                Assert.Equal(calc.Value[0], action.CamValue, 12);
                Assert.Equal(calc.Value[1], action.CamRoundedValue, 12);
                // The nominal never moves, whatever calculation is chosen.
                Assert.Equal(0.05, action.NominalValue, 12);
            }
        }

        [Fact]
        public void Converters_ConvertBetweenMetresRadiansAndDisplayUnits()
        {
            // Index 5 is inches: 0.0508 m / 0.0254 gives 2 in.
            var inch = new DistanceValueConverter(5);
            Assert.Equal(2.0, inch.ValueFromMKSValue(0.0508), 9);
            Assert.Equal(0.0254, inch.MKSValueFromValue(1.0), 9);
            // Rounding happens in the display unit: 1.23456 in becomes 1.23 in at 2 decimals and
            // is then converted back to metres.
            Assert.Equal(1.23 * 0.0254, inch.ToRoundedMKSValue(1.23456 * 0.0254, 2), 12);
            Assert.Equal("in", inch.UnitSymbol);
            // Indexes 0 and 3 both give millimetres. The expected string is built with the current
            // culture's decimal separator, so the check holds in any culture.
            Assert.Equal(25.0, new DistanceValueConverter(0).ValueFromMKSValue(0.025), 9);
            Assert.Equal(2.5.ToString("0.000") + " mm", new DistanceValueConverter(3).ValueToString(2.5, 3, true));
            // Index 3 converts to degrees; index 2 leaves radians as they are.
            Assert.Equal(180.0, new AngleValueConverter(3).ValueFromMKSValue(Math.PI), 9);
            Assert.Equal(Math.PI, new AngleValueConverter(2).ValueFromMKSValue(Math.PI), 12);
        }

        [Fact]
        public void DimensionReader_ReadsDimensions_UsableWhenDrivingAndToleranced_PmiOnRequest()
        {
            var options = Parts.Options();
            const string tol = "DisplayType=\"Unilateral\" UpperTolerance=\"+0.1\" LowerTolerance=\"-0.1\"";
            var doc = Part("<Model/>" + Parts.Dim("A", 0.05, tol) + Parts.Dim("B", 0.05, "Driving=\"false\" " + tol)
                           + Parts.Dim("C", 0.05, "PMI=\"true\" " + tol) + Parts.Dim("D", 0.05));

            // Keys are the system names, "S" plus the name. C is a PMI dimension and is skipped
            // while ProcessSynchDimensions is off.
            var tolerances = Read(new PartDimToleranceReader(options.ModelConfig), doc);
            Assert.Equal(new[] { "SA", "SB", "SD" }, tolerances.Keys.OrderBy(k => k));
            // A is driving and toleranced, so it is usable. B carries a tolerance but is not
            // driving, and D has no tolerance; neither is usable.
            Assert.True(tolerances["SA"].CamAction.IsCamUsable);
            Assert.True(tolerances["SB"].HasTolerance);
            Assert.False(tolerances["SB"].CamAction.IsCamUsable);
            Assert.False(tolerances["SD"].CamAction.IsCamUsable);

            options.ModelConfig.ProcessSynchDimensions = true;
            // A new reader, built after the option is switched on, also reads C and marks it as
            // PMI.
            tolerances = Read(new PartDimToleranceReader(options.ModelConfig), doc);
            Assert.True(tolerances["SC"].IsPMI);
        }

        [Fact]
        public void HoleDataReader_ReadsClassAndUnitTolerances_OfUnsuppressedHoles()
        {
            var options = Parts.Options();
            var doc = Part("<Model>" +
                "<Hole Name=\"H1\" SystemName=\"Hole_1\" ExtentType=\"Depth\" Depth=\"0.02\"><HoleData HoleDiameter=\"0.025\" " +
                "IsHoleDiameterToleranceApplied=\"1\" HoleDiameterToleranceType=\"HoleClassTolerance\" HoleDiameterToleranceHoleClassName=\"H7\" " +
                "HoleDiameterToleranceHoleClassUpper=\"0.000021\" HoleDiameterToleranceHoleClassLower=\"0\" IsHoleDepthToleranceApplied=\"1\" " +
                "HoleDepthToleranceType=\"UnitTolerance\" HoleDepthUnitToleranceUpper=\"0.0002\" HoleDepthUnitToleranceLower=\"-0.0002\"/></Hole>" +
                "<Hole Name=\"H2\" SystemName=\"Hole_2\"><HoleData HoleDiameter=\"0.006\" TreatmentType=\"Threaded\" IsHoleDiameterToleranceApplied=\"1\" " +
                "HoleDiameterToleranceType=\"UnitTolerance\" HoleDiameterUnitToleranceUpper=\"0.0001\"/></Hole>" +
                "<Hole Name=\"H3\" SystemName=\"Hole_3\" Suppress=\"true\"><HoleData HoleDiameter=\"0.006\" IsHoleDiameterToleranceApplied=\"1\" " +
                "HoleDiameterToleranceType=\"UnitTolerance\" HoleDiameterUnitToleranceUpper=\"0.0001\"/></Hole></Model>");

            // Hole_1 yields two entries: a diameter with a fit class and a depth with a unit
            // tolerance. Hole_2, which is threaded, and Hole_3, which is suppressed, yield none.
            var tolerances = Read(new PartHoleToleranceReader(options.ModelConfig), doc);

            Assert.Equal(new[] { "Hole_1:Diameter", "Hole_1:FiniteDepth" }, tolerances.Keys.OrderBy(k => k));
            ITolerance diameter = tolerances["Hole_1:Diameter"];
            Assert.True(diameter.HasClass);
            Assert.Equal("H7", diameter.ToleranceClass);
            // Values come back in millimetres: 0.000021 m becomes 0.021 and 0.025 m becomes 25.
            Assert.Equal(0.021, diameter.ToleranceUpper, 9);
            Assert.Equal(25.0, diameter.Value, 9);
            ITolerance depth = tolerances["Hole_1:FiniteDepth"];
            Assert.True(depth.HasTolerance && depth.CamAction.IsCamUsable);
            Assert.Equal(-0.2, depth.ToleranceLower, 9);
        }

        [Fact]
        public void HoleProfileReader_MakesHoleDimensionsOfDiameters_AndTheirCamValueSetsTheHoleData()
        {
            // P lies in a profile on plane Top, which the pattern of Hole_2 also uses. D and X lie
            // in Hole_1's own profile.
            var options = Parts.Options();
            const string tol = "DisplayType=\"Unilateral\" UpperTolerance=\"+0.1\" LowerTolerance=\"0\"";
            var doc = Part("<RefPlane Name=\"Top\"/><ProfileSet><Profile Plane=\"Top\">" + Parts.Dim("P", 0.006, tol, "CircularDiameter") +
                "</Profile></ProfileSet><Model>" +
                "<Hole Name=\"H1\" SystemName=\"Hole_1\"><HoleData HoleDiameter=\"0.008\"/><Profile Plane=\"Top\">" +
                Parts.Dim("D", 0.008, tol, "CircularDiameter") + Parts.Dim("X", 0.02, tol) + "</Profile></Hole>" +
                "<Hole Name=\"H2\" SystemName=\"Hole_2\"><HoleData HoleDiameter=\"0.006\"/></Hole>" +
                "<UserDefinedPattern Name=\"Pattern\" SystemName=\"Pattern_1\" PatternPlane=\"Top\" InputFeatures=\"Hole_2\"/></Model>");
            // Parts.Worker already reads tolerances for the worker; the separate Read calls below
            // only give the test a dictionary to inspect.
            var worker = Parts.Worker(doc, options);

            // The plain dimension reader runs first. The hole-dimension reader then turns the
            // diameter dimensions in that same dictionary into hole dimensions.
            var tolerances = Read(new PartHoleDimToleranceReader(options.ModelConfig), doc,
                Read(new PartDimToleranceReader(options.ModelConfig), doc));
            // D is a circular diameter in Hole_1's profile, so it becomes a HoleDim of Hole_1. P
            // is tied to the pattern, and X, being linear, stays a LinDim.
            Assert.Equal(CamWorker.EToleranceType.HoleDim, tolerances["SD"].ElementType);
            Assert.Equal("Hole_1", tolerances["SD"].ElementSystemName);
            Assert.Equal("Pattern_1", tolerances["SP"].ElementSystemName);
            Assert.Equal(CamWorker.EToleranceType.LinDim, tolerances["SX"].ElementType);

            worker.EnableAllPossibleTolerances(worker.GenerateToleranceViews());
            // Mean of +0.1/0 mm is +0.05 mm. Hole_1 goes from 8 to 8.05 mm, and Hole_2 goes from 6
            // to 6.05 mm through the pattern's profile dimension P.
            Assert.True(worker.SetCamValues());
            // Document order: data[0] is Hole_1's HoleData, data[1] is Hole_2's.
            var data = doc.Root.Descendants("HoleData").ToList();
            Assert.Equal(0.00805, Parts.Value(data[0], "HoleDiameter"), 9);
            Assert.Equal(0.00605, Parts.Value(data[1], "HoleDiameter"), 9);
        }

        [Fact]
        public void FitClasses_ComeFromTheClassesFile_ForTheNominalSize()
        {
            var doc = Part("<Model/>" + Parts.Dim("Bore", 0.025, "DisplayType=\"ToleranceClass\" HoleClass=\"H7\"")
                + Parts.Dim("Pin", 0.012, "DisplayType=\"ToleranceClass\" ShaftClass=\"g6\"")
                + Parts.Dim("Big", 0.1, "DisplayType=\"ToleranceClass\" HoleClass=\"H7\""));

            SEDimToleranceInfo.SEClassesFile = ClassesFile;
            // Bore, 25 mm H7, reads +0.021/0 mm from the classes file. It has a class but no plain
            // tolerance.
            var bore = new SEDimToleranceInfo(Dim(doc, "Bore"), true);
            Assert.True(bore.HasClass && !bore.HasTolerance);
            Assert.Equal(0.021, bore.UpperTol, 9);
            Assert.Equal(0.0, bore.LowerTol, 9);
            var pin = new SEDimToleranceInfo(Dim(doc, "Pin"), true);
            Assert.Equal("g6", pin.Class);
            // Pin, 12 mm g6, gives −0.006/−0.017 mm.
            Assert.Equal(-0.006, pin.UpperTol, 9);
            Assert.Equal(-0.017, pin.LowerTol, 9);
            // For Big, at 100 mm, the reader reports the class as not defined rather than
            // throwing.
            Assert.Contains("not defined", new SEDimToleranceInfo(Dim(doc, "Big"), true).TolErrorMessage);

            SEDimToleranceInfo.SEClassesFile = Path.Combine(Parts.NewFolder(), "none.txt");
            // A path with no file gives a "not found" message.
            Assert.Contains("not found", new SEDimToleranceInfo(Dim(doc, "Bore"), true).TolErrorMessage);
            // Restores the static path for the tests that follow.
            SEDimToleranceInfo.SEClassesFile = ClassesFile;
        }

        [Fact]
        public void CamAttributes_AreWrittenReadAndCleared()
        {
            var doc = Part("<Model/>" + Parts.Dim("A", 0.05));
            Dimension dim = Dim(doc, "A");
            bool hasNominal = false;
            double nominal = 0;
            int decimals = 0, order = 0;

            // The arguments are has-nominal, nominal 0.0501, decimals 3, order 7 and the max
            // calculation; ReadAttributes must return each of them unchanged.
            CamAttributes.WriteAttributes(dim, true, 0.0501, 3, 7, Calc.maxCalc);
            Assert.True(CamAttributes.ReadAttributes(dim, ref hasNominal, ref nominal, ref decimals, ref order, out Calc calc));
            Assert.True(hasNominal);
            Assert.Equal(0.0501, nominal, 12);
            Assert.Equal((3, 7, Calc.maxCalc), (decimals, order, calc));

            CamAttributes.ClearAttributes(dim);
            // Once the attributes are cleared, ReadAttributes returns false.
            Assert.False(CamAttributes.ReadAttributes(dim, ref hasNominal, ref nominal, ref decimals, ref order, out calc));
        }

        [Fact]
        public void CamFileInfo_NamesTheCamFile_BySuffixAndType()
        {
            var model = Parts.Options().ModelConfig;
            var info = new CamFileInfo(model);
            string dir = Parts.NewFolder();
            info.SetFileName(Path.Combine(dir, "Part.par"));
            // With default model options, the target gets the suffix "_CAM_Mean" and keeps the
            // input's .par type.
            info.SetTargetPath(false, null);

            Assert.Equal("Part_CAM_Mean.par", info.TargetFileName);
            Assert.Equal(Path.Combine(dir, "Part_CAM_Mean.par"), info.FullTargetFileName);
            Assert.EndsWith("CAM_Temp.par", info.TempFileName);
            info.OutputFileType = ToolOptionValues.EFileType.stp;
            info.CustSuffix = "v2";
            info.FileSuffixOption = ToolOptionValues.EFileSuffix.UserDefined;
            // A user-defined suffix comes from CustSuffix, and the extension follows
            // OutputFileType.
            Assert.Equal("Part_CAM_v2.stp", info.TargetFileName);
            info.FileSuffixOption = ToolOptionValues.EFileSuffix.NoSuffix;
            Assert.Equal("Part_CAM.stp", info.TargetFileName);
            // A name set by hand loses no extension: the output type's extension is appended to
            // it.
            info.TargetFileName = "cam";
            Assert.Equal("cam.stp", info.TargetFileName);
        }

        [Fact]
        public void ToleranceSummary_CountsClassesTolerancesDrivenFormulasAndErrors()
        {
            var options = Parts.Options();
            const string tol = "DisplayType=\"Unilateral\" UpperTolerance=\"+0.1\" LowerTolerance=\"-0.1\"";
            // Wrong has its upper limit below its lower limit. Driven is not driving, and Formula
            // is driven by a formula on Tol.
            var doc = Part("<Model/>" + Parts.Dim("Class", 0.025, "DisplayType=\"ToleranceClass\" HoleClass=\"H7\"")
                + Parts.Dim("Tol", 0.05, tol) + Parts.Dim("Driven", 0.05, "Driving=\"false\" " + tol)
                + Parts.Dim("Formula", 0.05, "Formula=\"Tol*2\" " + tol) + Parts.Dim("Plain", 0.05)
                + Parts.Dim("Wrong", 0.05, "DisplayType=\"Unilateral\" UpperTolerance=\"-0.1\" LowerTolerance=\"+0.1\""));
            var worker = Parts.Worker(doc, options);

            var summary = new ToleranceSummary(options.ModelConfig, worker.GenerateToleranceViews());

            // Wrong alone accounts for the one error, and its presence sets ToleranceErrorsFound.
            Assert.True(worker.ToleranceErrorsFound);
            Assert.Equal(6, summary.TotalTolerancesCount);
            Assert.Equal(1, summary.DimsCountWithError);
            // Class is the one dimension with a class, Driven the one toleranced but not driving,
            // and Formula the one driving with a formula.
            Assert.Equal(1, summary.DimsWithClassCount);
            Assert.Equal(3, summary.DimsWithToleranceCount);
            Assert.Equal(1, summary.DimsNotDrivingWithToleranceCount);
            Assert.Equal(3, summary.DimsPossibleCount);
            Assert.Equal(1, summary.DimsDrivingWithFormulaCount);
        }

        [Fact]
        public void Options_ToolReadsGlobalPreferences_BlocksRoundTripAsXml()
        {
            string globalPath = Parts.NewFolder();
            var global = new ToolGlobalOptions1 { RoundLinearToDecimals = 2, OutFileType = ToolOptionValues.EFileType.stp };
            // Only the part of ToXML from the ToolProperties1 element on is kept, wrapped in an
            // Options root. The file is named after the tool name passed below.
            File.WriteAllText(Path.Combine(globalPath, "CamMod.xml"), "<Options>" + global.ToXML().Substring(global.ToXML().IndexOf("<ToolProperties1")) + "</Options>");

            var tool = new MyProgramOptions(globalPath, "CamMod");
            Assert.Equal(Path.Combine(globalPath, "CamMod.xml"), tool.GlobalPrefsFilename);
            Assert.Equal(2, tool.GlobalConfig.RoundLinearToDecimals);
            Assert.Equal(ToolOptionValues.EFileType.stp, tool.GlobalConfig.OutFileType);
            // A folder without CamMod.xml falls back to 4 decimals.
            Assert.Equal(4, new MyProgramOptions(Parts.NewFolder(), "CamMod").GlobalConfig.RoundLinearToDecimals);

            var model = new ModelOptions { Comment = "first try", SuffixMethod = ToolOptionValues.EFileSuffix.NoSuffix };
            // Model options and private options must come back unchanged from their own ToXML
            // through FromXML.
            ModelOptions back = model.FromXML(model.ToXML());
            Assert.Equal(("first try", ToolOptionValues.EFileSuffix.NoSuffix), (back.Comment, back.SuffixMethod));

            var columns = new ToolPrivateOptions { ListColumnWidth = new List<int> { 10, 20 } };
            Assert.Equal(new[] { 10, 20 }, columns.FromXML(columns.ToXML()).ListColumnWidth);
        }
    }
}
