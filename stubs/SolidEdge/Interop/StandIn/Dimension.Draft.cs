// Stand-in for Solid Edge (the host is not rebuilt): the members of a dimension and its style that the
// dimension-editing functions (005_VALRETIASEToolDimEdit) use, kept in the <Dimension> element:
//   <Dimension ... TerminatorPosition="false" BreakPosition="Center" BreakDistance="0" DisplayHalf="false"
//              Prefix="" Suffix="" Superfix="" Subfix="" Subfix2="" Override="" Inspection="false">
//     <Style Name="ISO" TerminatorDisplay="Default" ProjectionLineDisplay="Show" Height="0.0035" .../>
//     <Terminator X="0" Y="0" Z="0" OriginX="0" OriginY="0" OriginZ="0"/>   (the origin end)
//     <Terminator X="0.05" Y="0" Z="0"/>                                     (the other end)
//   </Dimension>
// Enum values are member names without their prefix (BreakPosition "Left" = igDimBreakTextLeft); lengths in metres.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;
using SolidEdgeFrameworkSupport_VALRETIA;

namespace SolidEdge.StandIn
{
    public partial class StandInDimension
    {
        object Dimension.Document => Document;

        public bool TerminatorPosition
        {
            get => (bool?)Node.Attribute("TerminatorPosition") ?? false;
            set => Set("TerminatorPosition", value ? "true" : "false");
        }

        public DimBreakPositionConstants BreakPosition
        {
            get => XmlEnum.GetEnum(Node, "BreakPosition", "igDimBreakText", DimBreakPositionConstants.igDimBreakTextCenter);
            set => Set("BreakPosition", XmlEnum.FormatEnum(value, "igDimBreakText"));
        }

        public double BreakDistance
        {
            get => Xml.GetDouble(Node, "BreakDistance");
            set => Set("BreakDistance", Xml.Format(value));
        }

        public bool DisplayHalf => (bool?)Node.Attribute("DisplayHalf") ?? false;

        public string PrefixString { get => Text("Prefix"); set => Set("Prefix", value); }
        public string SuffixString { get => Text("Suffix"); set => Set("Suffix", value); }
        public string SuperfixString { get => Text("Superfix"); set => Set("Superfix", value); }
        public string SubfixString { get => Text("Subfix"); set => Set("Subfix", value); }
        public string SubfixString2 { get => Text("Subfix2"); set => Set("Subfix2", value); }
        public string OverrideString { get => Text("Override"); set => Set("Override", value); }

        public bool Inspection
        {
            get => (bool?)Node.Attribute("Inspection") ?? false;
            set => Set("Inspection", value ? "true" : "false");
        }

        /// <summary>Draws the dimension last, over the other elements of its sheet.</summary>
        public void BringToFront()
        {
            XElement parent = Node.Parent;
            Node.Remove();
            parent.Add(Node);
            Document.Dirty = true;
        }

        public DisplayData GetDisplayData() => new StandInDisplayData(this);

        private string Text(string attribute) => (string)Node.Attribute(attribute) ?? "";
    }

    public partial class StandInDimStyle
    {
        public string Name => (string)Node.Attribute("Name") ?? "";

        public DimTermDisplayTypeConstants TerminatorDisplay
        {
            get => XmlEnum.GetEnum(Node, "TerminatorDisplay", "igDimTermDisplay", DimTermDisplayTypeConstants.igDimTermDisplayDefault);
            set => Set("TerminatorDisplay", XmlEnum.FormatEnum(value, "igDimTermDisplay"));
        }

        public DimProjDisplayTypeConstants ProjectionLineDisplay
        {
            get => XmlEnum.GetEnum(Node, "ProjectionLineDisplay", "igDimProjDisplay", DimProjDisplayTypeConstants.igDimProjDisplayDefault);
            set => Set("ProjectionLineDisplay", XmlEnum.FormatEnum(value, "igDimProjDisplay"));
        }

        public DimProjDisplayTypeConstants ProjectionLineDisplayForIntersectionPoint
        {
            get => XmlEnum.GetEnum(Node, "ProjectionLineDisplayForIntersectionPoint", "igDimProjDisplay", DimProjDisplayTypeConstants.igDimProjDisplayDefault);
            set => Set("ProjectionLineDisplayForIntersectionPoint", XmlEnum.FormatEnum(value, "igDimProjDisplay"));
        }

        public DimTermTypeConstants OriginTerminatorType
        {
            get => XmlEnum.GetEnum(Node, "OriginTerminatorType", "ig", DimTermTypeConstants.igTriangleFilled);
            set => Set("OriginTerminatorType", XmlEnum.FormatEnum(value, "ig"));
        }

        public DimTermTypeConstants TerminatorType
        {
            get => XmlEnum.GetEnum(Node, "TerminatorType", "ig", DimTermTypeConstants.igTriangleFilled);
            set => Set("TerminatorType", XmlEnum.FormatEnum(value, "ig"));
        }

        public DimTextOrientationConstants TextOrientation
        {
            get => XmlEnum.GetEnum(Node, "TextOrientation", "igDimTextOrientation", DimTextOrientationConstants.igDimTextOrientationHorizontal);
            set => Set("TextOrientation", XmlEnum.FormatEnum(value, "igDimTextOrientation"));
        }

        public bool LineConnect { get => Flag("LineConnect"); set => Set("LineConnect", value ? "true" : "false"); }
        public bool TextAutoFillBackground { get => Flag("TextAutoFillBackground"); set => Set("TextAutoFillBackground", value ? "true" : "false"); }
        public bool AutoSuppressDiameter { get => Flag("AutoSuppressDiameter"); set => Set("AutoSuppressDiameter", value ? "true" : "false"); }
        public bool SuppressSymmetricDiameterSymbol { get => Flag("SuppressSymmetricDiameterSymbol"); set => Set("SuppressSymmetricDiameterSymbol", value ? "true" : "false"); }

        public double Height => Xml.GetDouble(Node, "Height");

        public DimSymbolPositionConstants SymbolPosition
        {
            get => XmlEnum.GetEnum(Node, "SymbolPosition", "igDimSymbolPosition", DimSymbolPositionConstants.igDimSymbolPositionEitherSideOfNumericValue);
            set => Set("SymbolPosition", XmlEnum.FormatEnum(value, "igDimSymbolPosition"));
        }

        public DimNTSTypeConstants NTSSymbol
        {
            get => XmlEnum.GetEnum(Node, "NTSSymbol", "ig", DimNTSTypeConstants.igNormalText);
            set => Set("NTSSymbol", XmlEnum.FormatEnum(value, "ig"));
        }

        private bool Flag(string attribute) => (bool?)Node.Attribute(attribute) ?? false;

        private void Set(string attribute, string value)
        {
            Node.SetAttributeValue(attribute, value);
            Dimension.Document.Dirty = true;
        }
    }

    /// <summary>The terminators a dimension draws, from its &lt;Terminator&gt; elements: the first is the origin end
    /// (drawn with the style's OriginTerminatorType), the second the other end (TerminatorType).</summary>
    public class StandInDisplayData : DisplayData
    {
        private readonly StandInDimension _dimension;
        private readonly List<XElement> _terminators;

        public StandInDisplayData(StandInDimension dimension)
        {
            _dimension = dimension;
            _terminators = dimension.Node.Elements("Terminator").ToList();
        }

        public int GetTerminatorCount() => _terminators.Count;

        public void GetTerminatorAtIndex(int Index, out DimTermTypeConstants Type, out bool IsBroken, out double x, out double y, out double z,
            out double OriginX, out double OriginY, out double OriginZ, out double ViewX, out double ViewY, object Reserved1, object Reserved2)
        {
            XElement t = _terminators[Index];
            Type = Index == 0 ? _dimension.Style.OriginTerminatorType : _dimension.Style.TerminatorType;
            IsBroken = (bool?)t.Attribute("IsBroken") ?? false;
            x = Xml.GetDouble(t, "X");
            y = Xml.GetDouble(t, "Y");
            z = Xml.GetDouble(t, "Z");
            OriginX = Xml.GetDouble(t, "OriginX");
            OriginY = Xml.GetDouble(t, "OriginY");
            OriginZ = Xml.GetDouble(t, "OriginZ");
            ViewX = x;
            ViewY = y;
        }
    }

    /// <summary>Reading and writing enum values of the XML.</summary>
    public static class XmlEnum
    {
        /// <summary>An enum value written as its member name without the prefix, or as a number.</summary>
        public static T GetEnum<T>(XElement node, string attribute, string prefix, T defaultValue) where T : struct
        {
            string text = (string)node.Attribute(attribute);
            if (string.IsNullOrEmpty(text)) return defaultValue;
            return (T)Enum.Parse(typeof(T), text.StartsWith("ig") || char.IsDigit(text[0]) ? text : prefix + text);
        }

        public static string FormatEnum<T>(T value, string prefix) where T : struct
        {
            string text = value.ToString();
            return text.StartsWith(prefix) ? text.Substring(prefix.Length) : text;
        }
    }
}
