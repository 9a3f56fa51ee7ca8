// Stand-in for Solid Edge's physical properties (the host is not rebuilt; it has no geometry): a <Model> carries
// its measured Volume (m³) and Area (m²), the document's <Material Density> (kg/m³) gives the mass.
//   <PhysicalProperties Status="ModelBased|UserDefined" Volume="" Area="" Mass="" UpToDate="false"/>
// Status: how the document's values are known (absent: not computed); with UserDefined its Volume, Area and Mass
// are the values. An assembly's values are the sum over its occurrences included in physical properties, unless
// they are user defined; UpToDate="false" marks them out of date.
using System;
using System.Linq;
using System.Xml.Linq;
using SolidEdgeAssembly_VALRETIA;
using SolidEdgePart_VALRETIA;

namespace SolidEdge.StandIn
{
    public partial class StandInDocument
    {
        public PhysicalPropertiesStatusConstants PhysicalPropertiesStatus =>
            XmlEnum.GetEnum(Root.Element("PhysicalProperties") ?? new XElement("PhysicalProperties"), "Status", "igPhysicalProperties",
                (PhysicalPropertiesStatusConstants)0);

        public void GetUserPhysicalProperties(out double Volume, out double Area, out double Mass, ref double[] CenterOfGravity,
            ref double[] CenterOfVolume, ref double[] GlobalMoments, ref double[] PrincipalAxes, ref double[] PrincipalMoments,
            ref double[] RadiiOfGyration)
        {
            XElement user = Root.Element("PhysicalProperties") ?? new XElement("PhysicalProperties");
            double[] values = StandInPhysicalProperties.UserDefined(user);
            Mass = values[0];
            Volume = values[1];
            Area = values[2];
        }
    }

    public static class StandInPhysicalProperties
    {
        /// <summary>A model's values: false when it has no measured volume.</summary>
        public static bool OfModel(XElement model, out double density, out double volume, out double area, out double mass)
        {
            XElement material = model.Document?.Root?.Element("Material");
            density = material == null ? 0 : Xml.GetDouble(material, "Density");
            volume = Xml.GetDouble(model, "Volume");
            area = Xml.GetDouble(model, "Area");
            mass = density * volume;
            return model.Attribute("Volume") != null;
        }

        internal static double[] UserDefined(XElement props) =>
            new[] { Xml.GetDouble(props, "Mass"), Xml.GetDouble(props, "Volume"), Xml.GetDouble(props, "Area") };

        /// <summary>Mass, volume and area of a document: user defined, of its first model, or summed over an assembly's occurrences.</summary>
        internal static double[] Of(StandInDocument doc)
        {
            XElement props = doc.Root.Element("PhysicalProperties");
            if ((string)props?.Attribute("Status") == "UserDefined") return UserDefined(props);
            if (doc is StandInAssemblyDocument asm)
                return asm.Occurrences.Cast<StandInOccurrence>().Where(o => o.IncludeInPhysicalProperties)
                    .Select(o => o.OccurrenceDocument is StandInDocument d ? Of(d) : new double[3])
                    .Aggregate(new double[3], (sum, v) => new[] { sum[0] + v[0], sum[1] + v[1], sum[2] + v[2] });
            XElement model = doc.Root.Element("Model");
            if (model == null || !OfModel(model, out _, out double volume, out double area, out double mass)) return new double[3];
            return new[] { mass, volume, area };
        }
    }

    /// <summary>An assembly's physical properties.</summary>
    public class StandInAssemblyPhysicalProperties : AssemblyPhysicalProperties
    {
        private readonly StandInAssemblyDocument _doc;

        public StandInAssemblyPhysicalProperties(StandInAssemblyDocument doc) => _doc = doc;

        public bool IsUpToDate => (bool?)_doc.Root.Element("PhysicalProperties")?.Attribute("UpToDate") ?? true;

        public void GetAssemblyPhysicalProperties(out double Mass, out double Volume, out double Area, ref double[] CenterOfGravity,
            ref double[] CenterOfVolume, ref double[] GlobalMoments, ref double[] PrincipalAxis1, ref double[] PrincipalAxis2,
            ref double[] PrincipalAxis3, ref double[] PrincipalMoments, ref double[] RadiiOfGyration, out bool UserDefined, out bool UpToDate)
        {
            double[] values = StandInPhysicalProperties.Of(_doc);
            Mass = values[0];
            Volume = values[1];
            Area = values[2];
            UserDefined = _doc.PhysicalPropertiesStatus == PhysicalPropertiesStatusConstants.igPhysicalPropertiesUserDefined;
            UpToDate = IsUpToDate;
        }
    }
}
