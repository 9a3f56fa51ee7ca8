// Stand-in for a Solid Edge part document (the host is not rebuilt), on its XML (README "Stand-in document format"):
// reference planes, profile sets with their profiles and dimensions, and the model with its features, holes
// (hole data, hole profile) and user-defined patterns. One window with one view, kept in memory.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Xml.Linq;
using SolidEdgeFramework_VALRETIA;
using SolidEdgePart_VALRETIA;

namespace SolidEdge.StandIn
{
    public class StandInPartDocument : StandInDocument, PartDocument
    {
        private readonly StandInWindows _windows = new StandInWindows();

        internal StandInPartDocument(StandInApplication app, XDocument xml, string fullName) : base(app, xml, fullName) { }

        public ModelingModeConstants ModelingMode =>
            IsSynchronous ? ModelingModeConstants.seModelingModeSynchronous : ModelingModeConstants.seModelingModeOrdered;

        public Models Models => new StandInModels(Root.Elements("Model").Select(m => (Model)new StandInModel(this, m)));
        public RefPlanes RefPlanes => new StandInRefPlanes(Root.Elements("RefPlane").Select(p => new StandInRefPlane(this, p)));
        public ProfileSets ProfileSets => new StandInProfileSets(Root.Elements("ProfileSet").Select(p => new StandInProfileSet(this, p)));
        public Windows Windows => _windows;
        public object DimensionStyles => new StandInDimensionStyles(this);

        public DesignEdgebarFeatures DesignEdgebarFeatures =>
            new StandInEdgebarFeatures(RefPlanes.Cast<object>().Concat(Root.Elements("Model").SelectMany(m => StandInModel.FeaturesOf(this, m))));

        internal StandInRefPlane FindRefPlane(string name) =>
            Root.Elements("RefPlane").Where(p => (string)p.Attribute("Name") == name).Select(p => new StandInRefPlane(this, p)).FirstOrDefault();

        /// <summary>Moves the model to synchronous: the document and its features become synchronous.</summary>
        public void MoveToSynchronous(object pFeatureUnk, bool bIgnoreWarnings, bool bExtendSelection, ref int NumberOfFeaturesCausingError,
            ref Array ErrorMessageArray, ref int NumberOfFeaturesCausingWarning, ref Array WarningMessageArray, ref double VolumeDifference)
        {
            Root.SetAttributeValue("ModelingMode", "Synchronous");
            foreach (XElement f in Root.Descendants().Where(e => e.Attribute("ModelingMode") != null)) f.SetAttributeValue("ModelingMode", "Synchronous");
            NumberOfFeaturesCausingError = 0;
            NumberOfFeaturesCausingWarning = 0;
            Dirty = true;
        }
    }

    public class StandInModels : StandInCollection<Model>, Models
    {
        public StandInModels(IEnumerable<Model> items) : base(items) { }
    }

    /// <summary>A <Model>: its <Feature>, <Hole> and <UserDefinedPattern> children, and attribute sets.</summary>
    public class StandInModel : Model
    {
        public StandInModel(StandInPartDocument doc, XElement node)
        {
            Document = doc;
            Node = node;
        }

        public StandInPartDocument Document { get; }
        public XElement Node { get; }

        public Holes Holes => new StandInHoles(Node.Elements("Hole").Select(h => new StandInHole(Document, h)));
        public UserDefinedPatterns UserDefinedPatterns =>
            new StandInUserDefinedPatterns(Node.Elements("UserDefinedPattern").Select(p => new StandInUserDefinedPattern(Document, p)));
        public Features Features => new StandInFeatures(FeaturesOf(Document, Node));
        public StandInAttributeSets AttributeSets => new StandInAttributeSets(Document, Node);

        internal static IEnumerable<object> FeaturesOf(StandInPartDocument doc, XElement model) =>
            model.Elements().Select<XElement, object>(e =>
                e.Name == "Hole" ? new StandInHole(doc, e)
                : e.Name == "UserDefinedPattern" ? new StandInUserDefinedPattern(doc, e)
                : e.Name != "Feature" ? null
                : (string)e.Attribute("Type") == "CopiedPart" ? new StandInCopiedPart(doc, e) : new StandInFeature(doc, e)).Where(f => f != null);
    }

    public class StandInFeatures : StandInCollection<object>, Features
    {
        public StandInFeatures(IEnumerable<object> items) : base(items) { }
    }

    public class StandInEdgebarFeatures : StandInCollection<object>, DesignEdgebarFeatures
    {
        public StandInEdgebarFeatures(IEnumerable<object> items) : base(items) { }
    }

    /// <summary>A <Feature Type="..." Name="..." [ModelingMode="Synchronous"]/>.</summary>
    public class StandInFeature
    {
        public StandInFeature(StandInPartDocument doc, XElement node)
        {
            Document = doc;
            Node = node;
        }

        public StandInPartDocument Document { get; }
        public XElement Node { get; }
        public string Name => (string)Node.Attribute("Name") ?? "";

        public ModelingModeConstants ModelingModeType =>
            ((string)Node.Attribute("ModelingMode") ?? (Document.IsSynchronous ? "Synchronous" : "Ordered")) == "Synchronous"
                ? ModelingModeConstants.seModelingModeSynchronous : ModelingModeConstants.seModelingModeOrdered;
    }

    public class StandInCopiedPart : StandInFeature, CopiedPart
    {
        public StandInCopiedPart(StandInPartDocument doc, XElement node) : base(doc, node) { }
    }

    public class StandInHoles : StandInCollection<StandInHole>, Holes
    {
        public StandInHoles(IEnumerable<StandInHole> items) : base(items) { }
    }

    /// <summary>A <Hole SystemName Name ExtentType="Depth" Depth Suppress> with <HoleData> and an optional <Profile>.</summary>
    public class StandInHole : StandInFeature, Hole
    {
        public StandInHole(StandInPartDocument doc, XElement node) : base(doc, node) { }

        public string SystemName => (string)Node.Attribute("SystemName") ?? Name;
        public string DisplayName => Name;
        public bool Suppress => (bool?)Node.Attribute("Suppress") ?? false;

        public FeaturePropertyConstants ExtentType =>
            Node.Attribute("ExtentType") == null ? 0 : (FeaturePropertyConstants)Enum.Parse(typeof(FeaturePropertyConstants), "ig" + (string)Node.Attribute("ExtentType"));

        public double Depth
        {
            get => Xml.GetDouble(Node, "Depth");
            set
            {
                Node.SetAttributeValue("Depth", Xml.Format(value));
                Document.Dirty = true;
            }
        }

        public object HoleData
        {
            get
            {
                XElement data = Node.Element("HoleData");
                if (data == null) Node.Add(data = new XElement("HoleData"));
                return new StandInHoleData(Document, data);
            }
        }

        public object Profile => Node.Element("Profile") == null ? null : new StandInProfile(Document, Node.Element("Profile"));
    }

    public class StandInUserDefinedPatterns : StandInCollection<StandInUserDefinedPattern>, UserDefinedPatterns
    {
        public StandInUserDefinedPatterns(IEnumerable<StandInUserDefinedPattern> items) : base(items) { }
    }

    /// <summary>A <UserDefinedPattern SystemName Name PatternPlane="plane name" InputFeatures="hole system names"/>.</summary>
    public class StandInUserDefinedPattern : StandInFeature, UserDefinedPattern
    {
        public StandInUserDefinedPattern(StandInPartDocument doc, XElement node) : base(doc, node) { }

        public string SystemName => (string)Node.Attribute("SystemName") ?? Name;
        public string DisplayName => Name;
        public bool Suppress => (bool?)Node.Attribute("Suppress") ?? false;
        public object PatternPlane => Document.FindRefPlane((string)Node.Attribute("PatternPlane"));

        public void GetInputFeatures(ref Array InputFeatures)
        {
            string[] names = ((string)Node.Attribute("InputFeatures") ?? "").Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
            InputFeatures = Document.Root.Descendants("Hole").Select(h => new StandInHole(Document, h))
                .Where(h => names.Contains(h.SystemName)).Cast<object>().ToArray();
        }
    }

    public class StandInRefPlanes : StandInCollection<StandInRefPlane>, RefPlanes
    {
        public StandInRefPlanes(IEnumerable<StandInRefPlane> items) : base(items) { }
    }

    /// <summary>A <RefPlane Name Visible/>; two objects of one plane are equal.</summary>
    public class StandInRefPlane : RefPlane
    {
        public StandInRefPlane(StandInPartDocument doc, XElement node)
        {
            Document = doc;
            Node = node;
        }

        public StandInPartDocument Document { get; }
        public XElement Node { get; }
        public string Name => (string)Node.Attribute("Name") ?? "";

        public bool Visible
        {
            get => (bool?)Node.Attribute("Visible") ?? true;
            set
            {
                Node.SetAttributeValue("Visible", value ? "true" : "false");
                Document.Dirty = true;
            }
        }

        public override bool Equals(object obj) => obj is StandInRefPlane other && other.Node == Node;
        public override int GetHashCode() => Node.GetHashCode();
    }

    public class StandInProfileSets : StandInCollection<StandInProfileSet>, ProfileSets
    {
        public StandInProfileSets(IEnumerable<StandInProfileSet> items) : base(items) { }
    }

    public class StandInProfileSet : ProfileSet
    {
        private readonly StandInPartDocument _doc;
        private readonly XElement _node;

        public StandInProfileSet(StandInPartDocument doc, XElement node)
        {
            _doc = doc;
            _node = node;
        }

        public Profiles Profiles => new StandInProfiles(_node.Elements("Profile").Select(p => new StandInProfile(_doc, p)));
    }

    public class StandInProfiles : StandInCollection<StandInProfile>, Profiles
    {
        public StandInProfiles(IEnumerable<StandInProfile> items) : base(items) { }
    }

    /// <summary>A <Profile Plane="plane name"> with its <Dimension> children.</summary>
    public class StandInProfile : Profile
    {
        private readonly StandInPartDocument _doc;
        private readonly XElement _node;

        public StandInProfile(StandInPartDocument doc, XElement node)
        {
            _doc = doc;
            _node = node;
        }

        public object Dimensions => new StandInDimensions(_doc, _node);
        public object Plane => _doc.FindRefPlane((string)_node.Attribute("Plane"));
    }

    public class StandInWindows : StandInCollection<object>, Windows
    {
        public StandInWindows() : base(new object[] { new StandInWindow() }) { }
    }

    public class StandInWindow : Window
    {
        public View View { get; } = new StandInView();
    }

    public class StandInView : View
    {
        /// <summary>True once the view was fitted to the model.</summary>
        public bool Fitted { get; private set; }
        public void Fit() => Fitted = true;
    }

    /// <summary>A hole's <HoleData>: each HoleData property is the attribute of its name; values in metres,
    /// Units Metric|English, HoleType/TreatmentType/...ToleranceType a constant's name without "ig".</summary>
    public class StandInHoleData : HoleData
    {
        public StandInHoleData(StandInPartDocument doc, XElement node)
        {
            Document = doc;
            Node = node;
        }

        public StandInPartDocument Document { get; }
        public XElement Node { get; }
        public StandInAttributeSets AttributeSets => new StandInAttributeSets(Document, Node);

        private double D([CallerMemberName] string name = null) => Xml.GetDouble(Node, name);
        private int I([CallerMemberName] string name = null) => (int?)Node.Attribute(name) ?? 0;
        private string S([CallerMemberName] string name = null) => (string)Node.Attribute(name) ?? "";
        private T E<T>(string prefix, [CallerMemberName] string name = null) =>
            Node.Attribute(name) == null ? default(T) : (T)Enum.Parse(typeof(T), prefix + (string)Node.Attribute(name));
        private HoleToleranceTypeConstants T([CallerMemberName] string name = null) => E<HoleToleranceTypeConstants>("ig", name);

        private void Set(object value, [CallerMemberName] string name = null)
        {
            Node.SetAttributeValue(name, value is double d ? Xml.Format(d) : Convert.ToString(value));
            Document.Dirty = true;
        }

        public HoleDataUnitsConstants Units => E<HoleDataUnitsConstants>("igHoleDataUnits");
        public FeaturePropertyConstants HoleType => E<FeaturePropertyConstants>("ig");
        public FeaturePropertyConstants TreatmentType => E<FeaturePropertyConstants>("ig");
        public double HoleDiameter { get => D(); set => Set(value); }
        public double CounterboreDiameter { get => D(); set => Set(value); }
        public double CounterboreDepth { get => D(); set => Set(value); }
        public double CountersinkDiameter { get => D(); set => Set(value); }
        public double HeadClearance { get => D(); set => Set(value); }
        public double ThreadDepth { get => D(); set => Set(value); }

        public int IsHoleDiameterToleranceApplied { get => I(); set => Set(value); }
        public HoleToleranceTypeConstants HoleDiameterToleranceType => T();
        public string HoleDiameterToleranceHoleClassName => S();
        public double HoleDiameterToleranceHoleClassUpper => D();
        public double HoleDiameterToleranceHoleClassLower => D();
        public double HoleDiameterUnitToleranceUpper => D();
        public double HoleDiameterUnitToleranceLower => D();

        public int IsHoleDepthToleranceApplied { get => I(); set => Set(value); }
        public HoleToleranceTypeConstants HoleDepthToleranceType => T();
        public string HoleDepthToleranceHoleClassName => S();
        public double HoleDepthToleranceHoleClassUpper => D();
        public double HoleDepthToleranceHoleClassLower => D();
        public double HoleDepthUnitToleranceUpper => D();
        public double HoleDepthUnitToleranceLower => D();

        public int IsCounterBoreDepthToleranceApplied { get => I(); set => Set(value); }
        public HoleToleranceTypeConstants CounterBoreDepthToleranceType => T();
        public string CounterBoreDepthToleranceHoleClassName => S();
        public double CounterBoreDepthToleranceHoleClassUpper => D();
        public double CounterBoreDepthToleranceHoleClassLower => D();
        public double CounterBoreDepthUnitToleranceUpper => D();
        public double CounterBoreDepthUnitToleranceLower => D();

        public int IsCounterBoreDiameterToleranceApplied { get => I(); set => Set(value); }
        public HoleToleranceTypeConstants CounterBoreDiameterToleranceType => T();
        public string CounterBoreDiameterToleranceHoleClassName => S();
        public double CounterBoreDiameterToleranceHoleClassUpper => D();
        public double CounterBoreDiameterToleranceHoleClassLower => D();
        public double CounterBoreDiameterUnitToleranceUpper => D();
        public double CounterBoreDiameterUnitToleranceLower => D();

        public int IsHeadClearanceToleranceApplied { get => I(); set => Set(value); }
        public HoleToleranceTypeConstants HeadClearanceToleranceType => T();
        public string HeadClearanceToleranceHoleClassName => S();
        public double HeadClearanceToleranceHoleClassUpper => D();
        public double HeadClearanceToleranceHoleClassLower => D();
        public double HeadClearanceUnitToleranceUpper => D();
        public double HeadClearanceUnitToleranceLower => D();

        public int IsCounterSinkDiameterToleranceApplied { get => I(); set => Set(value); }
        public HoleToleranceTypeConstants CounterSinkDiameterToleranceType => T();
        public string CounterSinkDiameterToleranceHoleClassName => S();
        public double CounterSinkDiameterToleranceHoleClassUpper => D();
        public double CounterSinkDiameterToleranceHoleClassLower => D();
        public double CounterSinkDiameterUnitToleranceUpper => D();
        public double CounterSinkDiameterUnitToleranceLower => D();

        public int IsThreadTaperDepthToleranceApplied { get => I(); set => Set(value); }
        public HoleToleranceTypeConstants ThreadTaperDepthToleranceType => T();
        public string ThreadTaperDepthToleranceHoleClassName => S();
        public double ThreadTaperDepthToleranceHoleClassUpper => D();
        public double ThreadTaperDepthToleranceHoleClassLower => D();
        public double ThreadTaperDepthUnitToleranceUpper => D();
        public double ThreadTaperDepthUnitToleranceLower => D();
    }
}
