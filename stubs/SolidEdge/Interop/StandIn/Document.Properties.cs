// Stand-in for a Solid Edge document's properties (the host is not rebuilt), read from its XML:
// the property sets (<PropertySet Name="..."><Property Name="..." Value="..."/></PropertySet>, Properties.cs),
// the status and the hardware flag (ExtendedSummaryInformation: Status, Hardware), the summary values
// (SummaryInformation: Last Author; ProjectInformation: Document Number, Revision) and the material
// (<Material Name="Steel" Density="7850" Gage="..." Thickness="0.002"/>: kg/m³, metres).
using System;
using System.Globalization;
using System.Linq;
using System.Xml.Linq;
using SolidEdgeFramework_VALRETIA;
using SolidEdgePart_VALRETIA;

namespace SolidEdge.StandIn
{
    public partial class StandInDocument
    {
        public object Properties => new StandInPropertySets(this);
        public object Parent => StandInApplication;
        public object SummaryInfo => new StandInSummaryInfo(this);

        /// <summary>The ExtendedSummaryInformation property Status (0 available ... 6 unknown).</summary>
        public DocumentStatus Status => (DocumentStatus)int.Parse(PropertyText("ExtendedSummaryInformation", "Status") ?? "0", CultureInfo.InvariantCulture);

        /// <summary>The ExtendedSummaryInformation property Hardware.</summary>
        public bool HardwareFile => bool.TryParse(PropertyText("ExtendedSummaryInformation", "Hardware"), out bool hardware) && hardware;

        /// <summary>The value of a property as written in the XML, null when the set or the property is not there.</summary>
        internal string PropertyText(string set, string name) =>
            (string)Root.Elements("PropertySet").Where(s => (string)s.Attribute("Name") == set).Elements("Property")
                .FirstOrDefault(p => (string)p.Attribute("Name") == name)?.Attribute("Value");

        /// <summary>Solid Edge asks for write access to the document; WasModified: it has unsaved changes.</summary>
        public void SeekWriteAccess(ref bool WasModified)
        {
            ReadOnly = false;
            WasModified = Dirty;
        }

        public void GetGlobalParameter(PartGlobalConstants Parameter, ref object Value) => GetModelParameter((int)Parameter, ref Value);

        public void GetGlobalParameter(SheetMetalGlobalConstants Parameter, ref object Value) => GetModelParameter((int)Parameter, ref Value);

        /// <summary>igMaterialName: the material's name ("" without one); igSheetMetalInBetweenThickness: its thickness
        /// (metres), Value left as it is without one.</summary>
        private void GetModelParameter(int parameter, ref object value)
        {
            XElement material = Root.Element("Material");
            if (parameter == (int)PartGlobalConstants.igMaterialName) value = (string)material?.Attribute("Name") ?? "";
            else if (parameter == (int)SheetMetalGlobalConstants.igSheetMetalInBetweenThickness && material?.Attribute("Thickness") != null)
                value = global::SolidEdge.StandIn.Xml.GetDouble(material, "Thickness");
        }
    }

    /// <summary>A document's summary values, read from its property sets.</summary>
    public class StandInSummaryInfo
    {
        private readonly StandInDocument _doc;

        public StandInSummaryInfo(StandInDocument doc) => _doc = doc;

        public string LastSavedBy => _doc.PropertyText("SummaryInformation", "Last Author") ?? "";
        public string DocumentNumber => _doc.PropertyText("ProjectInformation", "Document Number") ?? "";
        public string RevisionNumber => _doc.PropertyText("ProjectInformation", "Revision") ?? "";
    }

    /// <summary>The material table: a sheet-metal document's gage is its material's Gage.</summary>
    public class StandInMaterialTable : MatTable
    {
        public void GetCurrentGageName(object Document, ref string GageName) =>
            GageName = (string)((StandInDocument)Document).Root.Element("Material")?.Attribute("Gage") ?? "";
    }
}
