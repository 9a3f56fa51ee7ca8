// Stand-in for a Solid Edge dimension (the host is not rebuilt), second half: what a part's dimension holds as a
// variable, on the same <Dimension> element:
//   Formula="A/2" Driving="false" Status="Detached" PMI="true" HidePMI="true" Comment="..."
//   <Style LinearUnits="3" AngularUnits="3" PrimaryTrailingZeros="true"/>, <AttributeSet .../> children.
// Status is a DimStatusConstants member without "igDim"; missing attributes: no formula, driving, Normal,
// not PMI, shown, mm and degrees.
using System;
using System.Xml.Linq;
using SolidEdgeFrameworkSupport_VALRETIA;

namespace SolidEdge.StandIn
{
    public partial class StandInDimension
    {
        public string Formula
        {
            get => (string)Node.Attribute("Formula") ?? "";
            set => Set("Formula", value);
        }

        public bool Constraint
        {
            get => (bool?)Node.Attribute("Driving") ?? true;
            set => Set("Driving", value ? "true" : "false");
        }

        public DimStatusConstants StatusOfDimension =>
            (DimStatusConstants)Enum.Parse(typeof(DimStatusConstants), "igDim" + ((string)Node.Attribute("Status") ?? "Normal"));

        public bool IsPMI => (bool?)Node.Attribute("PMI") ?? false;

        public bool HidePMI
        {
            get => (bool?)Node.Attribute("HidePMI") ?? false;
            set => Set("HidePMI", value ? "true" : "false");
        }

        public void SetComment(string Comment) => Set("Comment", Comment);

        public StandInAttributeSets AttributeSets => new StandInAttributeSets(Document, Node);
    }

    public partial class StandInDimStyle
    {
        public bool PrimaryTrailingZeros
        {
            set
            {
                Node.SetAttributeValue("PrimaryTrailingZeros", value ? "true" : "false");
                Dimension.Document.Dirty = true;
            }
        }

        public int LinearUnits => (int?)Node.Attribute("LinearUnits") ?? 3;
        public int AngularUnits => (int?)Node.Attribute("AngularUnits") ?? 3;
    }
}
