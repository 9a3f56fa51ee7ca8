// Stand-in for a Solid Edge dimension (the host is not rebuilt), kept as a <Dimension> element:
//   <Dimension Name="A" SystemName="Dim1" Type="Linear" Value="0.025" DisplayType="Unilateral"
//              UpperTolerance="+0.1" LowerTolerance="-0.1" ToleranceSymbol="" HoleClass="" ShaftClass=""
//              UseStandardLimitAndFit="false"><Style .../></Dimension>
// Type is a DimTypeConstants member without "igDimType", DisplayType a DimDispTypeConstants member without
// "igDimDisplay" (or the whole name); the tolerances are texts in display units (mm, degrees).
using System;
using System.Globalization;
using System.Xml.Linq;
using SolidEdgeFrameworkSupport_VALRETIA;

namespace SolidEdge.StandIn
{
    public partial class StandInDimension : Dimension
    {
        public StandInDimension(StandInDocument document, XElement node)
        {
            Document = document;
            Node = node;
        }

        public StandInDocument Document { get; }
        public XElement Node { get; }

        public string Name
        {
            get => (string)Node.Attribute("Name") ?? "";
            set => Set("Name", value);
        }

        public string SystemName => (string)Node.Attribute("SystemName") ?? Name;

        public string get_Name(object Index) => Name;

        public DimTypeConstants DimensionType =>
            (DimTypeConstants)Enum.Parse(typeof(DimTypeConstants), "igDimType" + ((string)Node.Attribute("Type") ?? "Linear"));

        public double Value
        {
            get => Xml.GetDouble(Node, "Value");
            set => Set("Value", Xml.Format(value));
        }

        public DimDispTypeConstants DisplayType
        {
            get
            {
                string text = (string)Node.Attribute("DisplayType") ?? "Default";
                return (DimDispTypeConstants)Enum.Parse(typeof(DimDispTypeConstants), text.StartsWith("ig") ? text : "igDimDisplay" + text);
            }
            set => Set("DisplayType", value.ToString().Replace("igDimDisplay", ""));
        }

        public string PrimaryUpperTolerance
        {
            get => (string)Node.Attribute("UpperTolerance") ?? "";
            set => Set("UpperTolerance", value);
        }

        public string PrimaryLowerTolerance
        {
            get => (string)Node.Attribute("LowerTolerance") ?? "";
            set => Set("LowerTolerance", value);
        }

        public string PrimaryToleranceSymbol
        {
            get => (string)Node.Attribute("ToleranceSymbol") ?? "";
            set => Set("ToleranceSymbol", value);
        }

        public string HoleClassString
        {
            get => (string)Node.Attribute("HoleClass") ?? "";
            set => Set("HoleClass", value);
        }

        public string ShaftClassString
        {
            get => (string)Node.Attribute("ShaftClass") ?? "";
            set => Set("ShaftClass", value);
        }

        public bool UseStandardLimitAndFitTolerance
        {
            get => (bool?)Node.Attribute("UseStandardLimitAndFit") ?? false;
            set => Set("UseStandardLimitAndFit", value ? "true" : "false");
        }

        public DimStyle Style
        {
            get
            {
                XElement style = Node.Element("Style");
                if (style == null) Node.Add(style = new XElement("Style"));
                return new StandInDimStyle(this, style);
            }
        }

        protected void Set(string attribute, string value)
        {
            Node.SetAttributeValue(attribute, value);
            Document.Dirty = true;
        }
    }

    public partial class StandInDimStyle : DimStyle
    {
        public StandInDimStyle(StandInDimension dimension, XElement node)
        {
            Dimension = dimension;
            Node = node;
        }

        public StandInDimension Dimension { get; }
        public XElement Node { get; }
    }

    /// <summary>Reading and writing numbers of the XML, invariant culture.</summary>
    public static class Xml
    {
        public static double GetDouble(XElement node, string attribute, double defaultValue = 0)
        {
            string text = (string)node.Attribute(attribute);
            return text == null ? defaultValue : double.Parse(text, CultureInfo.InvariantCulture);
        }

        public static string Format(double value) => value.ToString("R", CultureInfo.InvariantCulture);
    }
}
