/*
 * Adds a dimension's tolerance to what SEDimInfo reads. A hole or shaft class, shown as a class or
 * as limit and fit, gets its deviations for the nominal size from a text classes file. Otherwise,
 * with ProcessUnitTolerances set, the primary upper and lower tolerance texts of a unilateral,
 * limit or stacked display are parsed. The file is read once into a static table shared by all
 * instances and read again only after SEClassesFile is set; problems go to TolErrorMessage.
 */
using System;
using System.Globalization;
using System.IO;
using System.Linq;
using SolidEdgeFrameworkSupport_VALRETIA;

namespace VALRETIA.SolidEdge.Basic
{
    /// <summary>A dimension with its tolerance: a fit class (limits from the classes file) or a unit tolerance
    /// (± tolerance, limits), both as signed deviations in display units.</summary>
    public class SEDimToleranceInfo : SEDimInfo
    {
        private static string _classesFile = "";
        private static string[][] _classes;

        /// <summary>The classes file: lines "class over upTo upper lower", sizes in mm, deviations in micrometres, ';' comments.</summary>
        public static string SEClassesFile
        {
            get => _classesFile;
            set
            {
                _classesFile = value ?? "";
                _classes = null;
            }
        }

        /// <summary>Read unit tolerances too (else only fit classes).</summary>
        public static bool ProcessUnitTolerances { get; set; }

        public SEDimToleranceInfo(Dimension dim, bool readNow) : base(dim, readNow)
        {
        }

        public bool HasClass { get; private set; }
        public string Class { get; private set; } = "";
        public bool HasTolerance { get; private set; }
        public double UpperTol { get; private set; }
        public double LowerTol { get; private set; }
        /// <summary>Why the tolerance could not be read, "" when it was.</summary>
        public string TolErrorMessage { get; private set; } = "";

        protected override void Read(Dimension dim)
        {
            base.Read(dim);
            DimDispTypeConstants display = dim.DisplayType;
            // A hole class wins over a shaft class; with neither, cls is "" and only a unit
            // tolerance can be read.
            string cls = dim.HoleClassString != "" ? dim.HoleClassString : dim.ShaftClassString;
            if (cls != "" && (display == DimDispTypeConstants.igDimDisplayToleranceClass
                || display == DimDispTypeConstants.igDimDisplayStandardLimitAndFit || dim.UseStandardLimitAndFitTolerance))
            {
                HasClass = true;
                Class = cls;
                ReadClassLimits();
            }
            else if (ProcessUnitTolerances && (display == DimDispTypeConstants.igDimDisplayUnilateral
                || display == DimDispTypeConstants.igDimDisplayLimit || display == DimDispTypeConstants.igStackedTolerance)
                && (dim.PrimaryUpperTolerance != "" || dim.PrimaryLowerTolerance != ""))
            {
                // HasTolerance is set before parsing, so it stays true with zero limits when a
                // text does not parse.
                HasTolerance = true;
                // An empty limit reads as 0: upper "0.1" with lower "" gives UpperTol 0.1 and
                // LowerTol 0. Under the invariant culture a comma decimal such as "0,1" fails.
                if (double.TryParse(Zero(dim.PrimaryUpperTolerance), NumberStyles.Float, CultureInfo.InvariantCulture, out double upper)
                    && double.TryParse(Zero(dim.PrimaryLowerTolerance), NumberStyles.Float, CultureInfo.InvariantCulture, out double lower))
                {
                    UpperTol = upper;
                    LowerTol = lower;
                }
                else
                {
                    TolErrorMessage = $"'{dim.PrimaryUpperTolerance}' / '{dim.PrimaryLowerTolerance}' is no tolerance";
                }
            }
        }

        private static string Zero(string text) => text == "" ? "0" : text;

        /// <summary>The deviations of the class for the nominal size, from the classes file.</summary>
        private void ReadClassLimits()
        {
            // The nominal size in mm, to match the file's sizes: 0.025 m gives 25.
            double size = InternalValue * 1000.0;
            if (IsAngular)
            {
                TolErrorMessage = $"Class {Class} on an angle";
                return;
            }
            if (_classes == null)
            {
                if (!File.Exists(_classesFile))
                {
                    TolErrorMessage = $"Classes file '{_classesFile}' not found";
                    return;
                }
                // Blank and ';' lines are dropped, and rows without exactly five fields are
                // ignored.
                _classes = File.ReadAllLines(_classesFile).Select(l => l.Trim()).Where(l => l != "" && !l.StartsWith(";"))
                    .Select(l => l.Split(new[] { ' ', '\t' }, StringSplitOptions.RemoveEmptyEntries)).Where(f => f.Length == 5).ToArray();
            }
            // Takes the first row of the class whose range holds the size, with the lower bound
            // excluded and the upper included. For rows "H7 18 30" and "H7 30 50", a size of 30
            // takes the first row and 30.001 the second. The class comparison is case-sensitive.
            string[] row = _classes.FirstOrDefault(f => f[0] == Class && Number(f[1]) < size && size <= Number(f[2]));
            if (row == null)
            {
                TolErrorMessage = $"Class {Class} not defined for {size.ToString(CultureInfo.InvariantCulture)} mm";
                return;
            }
            // Micrometres become metres before the display conversion, so an upper deviation of 21
            // becomes 2.1e-5 m.
            UpperTol = Converter.ValueFromMKSValue(Number(row[3]) * 1e-6);
            LowerTol = Converter.ValueFromMKSValue(Number(row[4]) * 1e-6);
        }

        /// <summary>
        /// Throws on text that is not an invariant-culture number; the base constructor catches it,
        /// logs it and sets DimError.
        /// </summary>
        private static double Number(string text) => double.Parse(text, CultureInfo.InvariantCulture);
    }
}
