// Stand-in for a Solid Edge assembly (the host is not rebuilt): a document of Type="Assembly" whose <Occurrence>
// elements name their components' files (relative to the assembly's folder, or absolute); a component's document is
// loaded from its file when asked for. README.md "Stand-in document format" lists the attributes.
//   <SolidEdgeDocument Type="Assembly" [Weldment="true"] [FileFamilyByDocument="true"]>
//     <OccurrenceProperty Name="Position" PropertyBehavior="Global" Description=""/>   (the occurrence properties)
//     <Occurrence Name="Shaft.par:1" File="Shaft.par" Quantity="2"><OccurrenceProperty Name="Position" Value="A1"/></Occurrence>
//     <Occurrence Name="Gear.asm:1" File="Gear.asm" Suppressed="true"/>
//     <Occurrence Internal="Cover" Name="Cover:1"/>                                       (an internal component, no file)
//     <SubOccurrence Path="Gear.asm:1/Wheel.par:1" Visible="false"/>                     (shown/hidden in this assembly)
//   </SolidEdgeDocument>
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using SolidEdgeAssembly_VALRETIA;

namespace SolidEdge.StandIn
{
    public class StandInAssemblyDocument : StandInDocument, AssemblyDocument
    {
        internal StandInAssemblyDocument(StandInApplication app, XDocument xml, string fullName) : base(app, xml, fullName) { }

        public Occurrences Occurrences => new StandInOccurrences(StandInOccurrence.Of(this, Root));
        public object DimensionStyles => new StandInDimensionStyles(this);
        /// <summary>A component is being edited in place (set by the stand-in's user).</summary>
        public bool InPlaceActivated { get; set; }
        public bool WeldmentAssembly => (bool?)Root.Attribute("Weldment") ?? false;
        public bool IsFileFamilyByDocument => (bool?)Root.Attribute("FileFamilyByDocument") ?? false;
        public AssemblyProperties AssemblyProperties => new StandInAssemblyProperties(this);
        public AssemblyPhysicalProperties PhysicalProperties => new StandInAssemblyPhysicalProperties(this);
    }

    public class StandInOccurrences : StandInCollection<StandInOccurrence>, Occurrences
    {
        public StandInOccurrences(IEnumerable<StandInOccurrence> items) : base(items) { }

        /// <summary>By 1-based index or by name.</summary>
        public new Occurrence Item(object Index) =>
            Index is string name ? Items.FirstOrDefault(o => o.Name == name) ?? throw new ArgumentException("No occurrence " + name) : base.Item(Index);
    }

    /// <summary>An &lt;Occurrence&gt; of an assembly (or of an internal subassembly, inside its element).</summary>
    public class StandInOccurrence : Occurrence
    {
        public StandInOccurrence(StandInAssemblyDocument document, XElement node)
        {
            Document = document;
            Node = node;
        }

        /// <summary>The assembly the occurrence stands in.</summary>
        public StandInAssemblyDocument Document { get; }
        public XElement Node { get; }

        internal static IEnumerable<StandInOccurrence> Of(StandInAssemblyDocument doc, XElement container) =>
            container.Elements("Occurrence").Select(o => new StandInOccurrence(doc, o));

        private bool Flag(string name, bool defaultValue) => (bool?)Node.Attribute(name) ?? defaultValue;
        private string File => (string)Node.Attribute("File");

        /// <summary>The Name attribute, else "file name:n" (n counting the occurrences of that file or internal component).</summary>
        public string Name => (string)Node.Attribute("Name") ?? System.IO.Path.GetFileName(StandInDocument.LocalPath(File ?? (string)Node.Attribute("Internal") ?? ""))
            + ":" + (Node.ElementsBeforeSelf("Occurrence").Count(o => (string)o.Attribute("File") == File && (string)o.Attribute("Internal") == (string)Node.Attribute("Internal")) + 1);

        public string OccurrenceFileName => File == null ? throw new InvalidOperationException(Name + " has no file")
            : System.IO.Path.GetFullPath(System.IO.Path.Combine(Document.Path, StandInDocument.LocalPath(File)));

        public bool Suppressed => Flag("Suppressed", false);

        public object OccurrenceDocument => Suppressed || File == null ? null : Document.StandInApplication.StandInDocuments.LoadComponent(OccurrenceFileName);

        /// <summary>A file of an assembly (.asm), or an internal component holding occurrences.</summary>
        public bool Subassembly => File == null ? Node.Elements("Occurrence").Any() : File.EndsWith(".asm", StringComparison.OrdinalIgnoreCase);

        public bool Visible
        {
            get => !Suppressed && Flag("Visible", true);
            set
            {
                Node.SetAttributeValue("Visible", value ? "true" : "false");
                Document.Dirty = true;
            }
        }

        public bool IsInternalComponent => Node.Attribute("Internal") != null;
        public InternalComponent InternalComponent => IsInternalComponent ? new StandInInternalComponent((string)Node.Attribute("Internal")) : null;
        public bool HasBodyOverride => Flag("BodyOverride", false);
        public bool IsNongraphic => Flag("Nongraphic", false);
        public bool HasNongraphicQuantity => Node.Attribute("NongraphicQuantity") != null;
        public double NongraphicQuantity => Xml.GetDouble(Node, "NongraphicQuantity");
        public string NongraphicDescription => (string)Node.Attribute("NongraphicDescription") ?? "";
        public int Quantity => (int?)Node.Attribute("Quantity") ?? 1;
        public int ItemNumber => (int?)Node.Attribute("ItemNumber") ?? 0;
        public bool IncludeInBom => Flag("IncludeInBom", true);
        public bool DisplayInSubAssembly => Flag("DisplayInSubAssembly", true);
        public bool DisplayAsReference => Flag("DisplayAsReference", false);
        public bool DisplayInDrawings => Flag("DisplayInDrawings", true);
        public bool IncludeInPhysicalProperties => Flag("IncludeInPhysicalProperties", true) && !Suppressed;
        public bool IncludeInInterference => Flag("IncludeInInterference", true);
        public bool Locatable => Flag("Locatable", true);
        /// <summary>Kind: StructuralFrame, Tube, PipeFitting or PipeSegment for a component of that kind.</summary>
        public bool IsStructuralFrameItem => (string)Node.Attribute("Kind") == "StructuralFrame";
        public bool IsPipeFitting => (string)Node.Attribute("Kind") == "PipeFitting";
        public bool IsPipeSegment => (string)Node.Attribute("Kind") == "PipeSegment";
        public bool IsTube() => (string)Node.Attribute("Kind") == "Tube";

        public string CustomPropertyValue(string Name) =>
            (string)Node.Elements("OccurrenceProperty").FirstOrDefault(p => (string)p.Attribute("Name") == Name)?.Attribute("Value");

        /// <summary>Where the subassembly's occurrences stand: its document's root, or this element for an internal one;
        /// null when there are none to reach.</summary>
        internal (StandInAssemblyDocument doc, XElement container) Components =>
            !Subassembly ? (null, null)
            : File == null ? (Document, Node)
            : OccurrenceDocument is StandInAssemblyDocument sub ? (sub, sub.Root) : (null, null);

        public SubOccurrences SubOccurrences => StandInSubOccurrences.Of(Document, Name, this);

        public AssemblyDocument TopLevelDocument => Document;
        public object Application => Document.StandInApplication;
    }

    public class StandInInternalComponent : InternalComponent
    {
        public StandInInternalComponent(string name) => Name = name;
        public string Name { get; }
    }

    public class StandInSubOccurrences : StandInCollection<StandInSubOccurrence>, SubOccurrences
    {
        public StandInSubOccurrences(IEnumerable<StandInSubOccurrence> items) : base(items) { }

        /// <summary>The components of an occurrence, seen from the top-level assembly under the occurrence's path.</summary>
        internal static StandInSubOccurrences Of(StandInAssemblyDocument top, string path, StandInOccurrence occurrence)
        {
            var (doc, container) = occurrence.Components;
            return new StandInSubOccurrences(doc == null ? Enumerable.Empty<StandInSubOccurrence>()
                : StandInOccurrence.Of(doc, container).Select(o => new StandInSubOccurrence(top, path + "/" + o.Name, o)));
        }
    }

    /// <summary>An occurrence of a subassembly reached from a top-level assembly by its path of occurrence names.</summary>
    public class StandInSubOccurrence : SubOccurrence
    {
        private readonly StandInAssemblyDocument _top;
        private readonly StandInOccurrence _occurrence;

        public StandInSubOccurrence(StandInAssemblyDocument top, string path, StandInOccurrence occurrence)
        {
            _top = top;
            Path = path;
            _occurrence = occurrence;
        }

        public string Path { get; }
        public string Name => _occurrence.Name;
        public string SubOccurrenceFileName => _occurrence.OccurrenceFileName;
        public object SubOccurrenceDocument => _occurrence.OccurrenceDocument;
        /// <summary>The same as SubOccurrenceDocument.</summary>
        public object OccurrenceDocument => _occurrence.OccurrenceDocument;
        public bool Subassembly => _occurrence.Subassembly;

        /// <summary>A &lt;SubOccurrence Path Visible&gt; of the top-level assembly, else the occurrence's own.</summary>
        public bool Visible
        {
            get => (bool?)State?.Attribute("Visible") ?? _occurrence.Visible;
            set
            {
                XElement state = State;
                if (state == null) _top.Root.Add(state = new XElement("SubOccurrence", new XAttribute("Path", Path)));
                state.SetAttributeValue("Visible", value ? "true" : "false");
                _top.Dirty = true;
            }
        }

        private XElement State => _top.Root.Elements("SubOccurrence").FirstOrDefault(s => (string)s.Attribute("Path") == Path);

        public bool IsInternalComponent => _occurrence.IsInternalComponent;
        public InternalComponent InternalComponent => _occurrence.InternalComponent;
        public bool HasBodyOverride => _occurrence.HasBodyOverride;
        public bool ExcludeFromReports => !_occurrence.IncludeInBom;
        public bool HideInSubassembly => !_occurrence.DisplayInSubAssembly;
        public bool DisplayAsDraftReference => _occurrence.DisplayAsReference;
        public bool HideInDrawing => !_occurrence.DisplayInDrawings;
        public bool ExcludeFromPhysicalProperties => !_occurrence.IncludeInPhysicalProperties;
        public bool ExcludeFromInterference => !_occurrence.IncludeInInterference;
        public bool Locatable => _occurrence.Locatable;
        public int ItemNumber => _occurrence.ItemNumber;
        public Occurrence ThisAsOccurrence => _occurrence;
        public SubOccurrences SubOccurrences => StandInSubOccurrences.Of(_top, Path, _occurrence);
        public AssemblyDocument TopLevelDocument => _top;
        public object Application => _top.StandInApplication;
    }

    /// <summary>The assembly's occurrence properties: its &lt;OccurrenceProperty&gt; elements.</summary>
    public class StandInAssemblyProperties : AssemblyProperties
    {
        private readonly StandInAssemblyDocument _doc;

        public StandInAssemblyProperties(StandInAssemblyDocument doc) => _doc = doc;

        public AssemblyPropertyList DefaultCustomOccurrenceProperties =>
            new StandInAssemblyPropertyList(_doc.Root.Elements("OccurrenceProperty").Select(p => new StandInAssemblyProperty(p)));
    }

    public class StandInAssemblyPropertyList : StandInCollection<StandInAssemblyProperty>, AssemblyPropertyList
    {
        public StandInAssemblyPropertyList(IEnumerable<StandInAssemblyProperty> items) : base(items) { }

        public new AssemblyProperty Item(object Index) => base.Item(Index);
    }

    /// <summary>One occurrence property: its items are the element's attributes (Name, PropertyBehavior, Description ...).</summary>
    public class StandInAssemblyProperty : AssemblyProperty
    {
        private readonly XElement _node;

        public StandInAssemblyProperty(XElement node) => _node = node;

        public int Count => _node.Attributes().Count();
        public string GetNameByIndex(int Index) => _node.Attributes().ElementAt(Index - 1).Name.LocalName;
        public object GetItemValue(string Name) => (string)_node.Attribute(Name);
        public int GetItemType(string Name) => 8;
    }
}
