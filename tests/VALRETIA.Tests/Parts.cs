using System;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using SolidEdge.StandIn;
using VALRETIA.Framework.Text;
using VALRETIA.SETool.CamModeler;
using VALRETIA.SETool.CamModeler.CAM;
using VALRETIA.SETool.Common;

namespace VALRETIA.Tests
{
    /// <summary>Parts the tests write, opened in the stand-in Solid Edge, and the CAM library's set-up as GenerateCamModel makes it.</summary>
    internal static class Parts
    {
        public static string NewFolder()
        {
            // Each call makes a new GUID-named folder under the temp camtests folder; nothing here
            // deletes it.
            string dir = Path.Combine(Path.GetTempPath(), "camtests", Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            return dir;
        }

        public static string Write(string folder, string name, string body)
        {
            string file = Path.Combine(folder, name);
            File.WriteAllText(file, "<SolidEdgeDocument Type=\"Part\">" + body + "</SolidEdgeDocument>");
            return file;
        }

        /// <summary>
        /// The system name is "S" plus the name, which is why tests look up keys such as "SA". The
        /// "R" format with the invariant culture writes a value that parses back exactly, with a
        /// decimal point in any culture.
        /// </summary>
        public static string Dim(string name, double value, string more = "", string type = "Linear") =>
            $"<Dimension Name=\"{name}\" SystemName=\"S{name}\" Type=\"{type}\" Value=\"{value.ToString("R", System.Globalization.CultureInfo.InvariantCulture)}\" {more}/>";

        public static StandInPartDocument Open(string file) => (StandInPartDocument)new StandInApplication().Documents.Open(file);

        /// <summary>
        /// Matches on Name or SystemName and returns the first element found in document order; it
        /// throws if nothing matches.
        /// </summary>
        public static XElement Element(XDocument doc, string name) =>
            doc.Descendants().First(e => (string)e.Attribute("Name") == name || (string)e.Attribute("SystemName") == name);

        public static double Value(XElement e, string attribute = "Value") => Xml.GetDouble(e, attribute);

        public static NLS Nls => new NLS("GenerateCamModel", "EN", AppDomain.CurrentDomain.BaseDirectory);

        public static MyProgramOptions Options()
        {
            // The tool name "none" makes the global preferences file CamMod.xml go unused here.
            var options = new MyProgramOptions(AppDomain.CurrentDomain.BaseDirectory, "none", new Messages());
            // Model settings are copied from the global ones first, then the localized arrays are
            // filled in.
            options.ModelConfig.InitFromGlobal(options.GlobalConfig);
            options.ModelConfig.InitLocalizedArrays(Nls);
            return options;
        }

        /// <summary>The CAM worker with the three readers, as GenerateCamModel sets it up, with the part's tolerances read.</summary>
        public static CamWorker Worker(StandInPartDocument doc, MyProgramOptions options)
        {
            // All three readers are added to one worker, as in GenerateCamModel.
            var worker = new CamWorker(options, Nls, new Messages())
                .WithDocument(doc)
                .AddToleranceReader(new PartDimToleranceReader(options.ModelConfig))
                .AddToleranceReader(new PartHoleDimToleranceReader(options.ModelConfig))
                .AddToleranceReader(new PartHoleToleranceReader(options.ModelConfig));
            // Tolerances are read before returning, so callers can go straight to
            // GenerateToleranceViews.
            worker.ReadTolerances(doc);
            return worker;
        }
    }
}
