using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;

namespace VALRETIA.CAD.GeneralTolerances
{
    /// <summary>
    /// One table of general tolerances (e.g. ISO 2768-1 for lengths), read from a text file of ';'-separated fields
    /// ('.' decimals, '#' comment lines):
    /// <code>
    /// Name;ISO 2768-1                   the standard; its tables of the other dimension types have the same name
    /// DisplayName;ISO 2768-{0}          the standard as a drawing notes it; {0} {1} {2}: the chosen class of each level
    /// DimensionType;Length              Length, Radial or Angular (EDimType)
    /// LangKeys;Range;ClassF;ClassM      language keys (section Table) of the range column and of each class
    /// Classes;f;m                       the classes; Classes1, Classes2: the classes of the second and third level
    /// 0.5;3;±0.05;±0.1                  a range (over, up to; an empty upper limit: no limit) and a deviation per class
    /// </code>
    /// A deviation is ±x or upper:lower (+0.2:-0.1), an angle in degrees and minutes (±0°30'), "-" where the class has
    /// none. A value belongs to the range over its lower limit up to its upper one; the first range holds its lower limit.
    /// </summary>
    public class GeneralToleranceData
    {
        /// <summary>The kind of dimension a table applies to.</summary>
        public enum EDimType
        {
            Length,
            Radial,
            Angular
        }

        private static readonly Regex NumberPattern = new Regex(@"^([+-]?)(\d+(?:\.\d*)?)(?:°(?:(\d+(?:\.\d*)?)')?)?$");

        private readonly List<RangeTolerances> _ranges = new List<RangeTolerances>();
        private readonly string[][] _classes = { new string[0], new string[0], new string[0] };
        private readonly List<string> _errors = new List<string>();
        private string _displayName = "";

        /// <summary>The file the table was read from.</summary>
        public string SourceFile { get; set; } = "";
        public string Name { get; private set; } = "";
        public EDimType DimensionType { get; private set; }
        /// <summary>The table's key among all tables: Name_DimensionType.</summary>
        public string Key => Name + "_" + DimensionType;
        /// <summary>The standard with the chosen classes, as a drawing notes it (e.g. "ISO 2768-m").</summary>
        public string DisplayName => (_displayName == "" ? Name : _displayName)
            .Replace("{0}", DefaultClass0).Replace("{1}", DefaultClass1).Replace("{2}", DefaultClass2);
        /// <summary>The errors of the file's lines, "line n: ...".</summary>
        public string[] ParserErrors => _errors.ToArray();
        /// <summary>The language keys of the range column and of each class of the first level.</summary>
        public string[] LangKeys { get; private set; } = new string[0];
        /// <summary>The chosen class of each level.</summary>
        public string DefaultClass0 { get; set; } = "";
        public string DefaultClass1 { get; set; } = "";
        public string DefaultClass2 { get; set; } = "";
        public IEnumerable<RangeTolerances> Ranges => _ranges;

        /// <summary>The classes of a level (0 the main one), empty when it has none.</summary>
        public string[] GetClasses(int level)
        {
            return level >= 0 && level < _classes.Length ? _classes[level] : new string[0];
        }

        /// <summary>The deviation texts of a range, one per class of the first level.</summary>
        public string[] GetToleranceTexts(int rangeIndex)
        {
            return _ranges[rangeIndex].ToleranceTexts;
        }

        /// <summary>
        /// The index of the range that holds value (mm, degrees for angles), with the lower and upper deviation of class
        /// class0Index there; -1 when no range holds it or the class has no deviation in it.
        /// </summary>
        public int FindTolerance(double value, int class0Index, out double min, out double max)
        {
            min = 0;
            max = 0;
            for (int i = 0; i < _ranges.Count; i++)
            {
                RangeTolerances range = _ranges[i];
                if (!range.Range.Holds(value, i == 0)) continue;
                if (class0Index < 0 || class0Index >= range.Lower.Length || double.IsNaN(range.Lower[class0Index])) return -1;
                min = range.Lower[class0Index];
                max = range.Upper[class0Index];
                return i;
            }
            return -1;
        }

        /// <summary>Reads the table; what a line holds wrongly goes into ParserErrors.</summary>
        public void Load(TextReader reader)
        {
            string line;
            int lineNo = 0;
            while ((line = reader.ReadLine()) != null)
            {
                lineNo++;
                line = line.Trim();
                if (line == "" || line.StartsWith("#")) continue;
                List<string> fields = line.Split(';').Select(f => f.Trim()).ToList();
                while (fields.Count > 1 && fields[fields.Count - 1] == "") fields.RemoveAt(fields.Count - 1);
                string[] values = fields.Skip(1).ToArray();
                switch (fields[0])
                {
                    case "Name": Name = values.FirstOrDefault() ?? ""; break;
                    case "DisplayName": _displayName = values.FirstOrDefault() ?? ""; break;
                    case "LangKeys": LangKeys = values; break;
                    case "Classes": _classes[0] = values; break;
                    case "Classes1": _classes[1] = values; break;
                    case "Classes2": _classes[2] = values; break;
                    case "DimensionType":
                        if (Enum.TryParse(values.FirstOrDefault(), out EDimType type) && Enum.IsDefined(typeof(EDimType), type))
                            DimensionType = type;
                        else
                            _errors.Add($"line {lineNo}: unknown dimension type '{values.FirstOrDefault()}'");
                        break;
                    default:
                        ReadRange(fields, lineNo);
                        break;
                }
            }
            if (Name == "") _errors.Add("no Name");
            if (_classes[0].Length == 0) _errors.Add("no Classes");
        }

        private void ReadRange(List<string> fields, int lineNo)
        {
            int count = _classes[0].Length;
            if (!TryNumber(fields[0], out double lower) || !(fields.Count > 1 && (fields[1] == "" || TryNumber(fields[1], out _))))
            {
                _errors.Add($"line {lineNo}: '{fields[0]}' is neither a keyword nor a range");
                return;
            }
            double upper = fields[1] == "" ? double.PositiveInfinity : Number(fields[1]);
            string[] texts = fields.Skip(2).ToArray();
            if (count == 0 || texts.Length != count)
            {
                _errors.Add($"line {lineNo}: {texts.Length} deviations for {count} classes");
                return;
            }
            var range = new RangeTolerances(new DimensionRange(lower, upper), texts, new double[count], new double[count]);
            for (int c = 0; c < count; c++)
            {
                if (!TryDeviation(texts[c], out range.Lower[c], out range.Upper[c]))
                {
                    _errors.Add($"line {lineNo}: '{texts[c]}' is no deviation");
                    return;
                }
            }
            _ranges.Add(range);
        }

        /// <summary>±x, upper:lower, or "-" (none: NaN).</summary>
        private static bool TryDeviation(string text, out double lower, out double upper)
        {
            lower = upper = double.NaN;
            if (text == "-") return true;
            if (text.StartsWith("±") && TryNumber(text.Substring(1), out double value))
            {
                lower = -value;
                upper = value;
                return true;
            }
            string[] parts = text.Split(':');
            return parts.Length == 2 && TryNumber(parts[0], out upper) && TryNumber(parts[1], out lower);
        }

        /// <summary>A number, or an angle in degrees and minutes (1°30' is 1.5).</summary>
        private static bool TryNumber(string text, out double value)
        {
            value = 0;
            Match m = NumberPattern.Match(text);
            if (!m.Success) return false;
            value = double.Parse(m.Groups[2].Value, CultureInfo.InvariantCulture);
            if (m.Groups[3].Success) value += double.Parse(m.Groups[3].Value, CultureInfo.InvariantCulture) / 60.0;
            if (m.Groups[1].Value == "-") value = -value;
            return true;
        }

        private static double Number(string text)
        {
            TryNumber(text, out double value);
            return value;
        }
    }
}
