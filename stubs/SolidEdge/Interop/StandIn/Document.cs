// Stand-in for a Solid Edge document (the host is not rebuilt). Each document is a plain XML file
// (.par, .psm, .asm, .dft); the root element's Type attribute says which kind it is. The stand-in's
// objects read and change that XML; Save and SaveAs write it back. README.md describes the format.
using System;
using System.IO;
using System.Xml.Linq;
using SolidEdgeFramework_VALRETIA;

namespace SolidEdge.StandIn
{
    public partial class StandInDocument : SolidEdgeDocument
    {
        public const string RootName = "SolidEdgeDocument";

        protected StandInDocument(StandInApplication app, XDocument xml, string fullName)
        {
            StandInApplication = app;
            Xml = xml;
            FullName = fullName;
        }

        public StandInApplication StandInApplication { get; }
        /// <summary>The document's content; the stand-in's objects work on its elements.</summary>
        public XDocument Xml { get; }
        public XElement Root => Xml.Root;

        public string FullName { get; private set; }
        public string Name => System.IO.Path.GetFileName(FullName);
        public string Path => System.IO.Path.GetDirectoryName(FullName);
        public Application Application => StandInApplication;
        public bool ReadOnly { get; set; }
        public bool Dirty { get; set; }

        /// <summary>The Type attribute of the root: Part, SheetMetal, Assembly or Draft.</summary>
        public string Kind => (string)Root.Attribute("Type") ?? "";
        public bool IsSynchronous => (string)Root.Attribute("ModelingMode") == "Synchronous";

        public virtual DocumentTypeConstants Type
        {
            get
            {
                switch (Kind)
                {
                    case "Part": return IsSynchronous ? DocumentTypeConstants.igSyncPartDocument : DocumentTypeConstants.igPartDocument;
                    case "SheetMetal": return IsSynchronous ? DocumentTypeConstants.igSyncSheetMetalDocument : DocumentTypeConstants.igSheetMetalDocument;
                    case "Assembly": return IsSynchronous ? DocumentTypeConstants.igSyncAssemblyDocument : DocumentTypeConstants.igAssemblyDocument;
                    case "Draft": return DocumentTypeConstants.igDraftDocument;
                    default: return DocumentTypeConstants.igUnknownDocument;
                }
            }
        }

        /// <summary>The environment the document is edited in.</summary>
        public virtual string EnvironmentName
        {
            get
            {
                switch (Kind)
                {
                    case "Draft": return "Draft";
                    case "Part": case "SheetMetal": case "Assembly": return (IsSynchronous ? "Sync " : "") + Kind;
                    default: return StandInEnvironments.ApplicationName;
                }
            }
        }

        /// <summary>Backslash paths as the project's code writes them, on this machine's file system.</summary>
        public static string LocalPath(string path) => System.IO.Path.DirectorySeparatorChar == '/' ? path.Replace('\\', '/') : path;

        internal static StandInDocument Load(StandInApplication app, string fullName)
        {
            XDocument xml = XDocument.Load(fullName);
            if (xml.Root?.Name.LocalName != RootName)
                throw new InvalidDataException("Not a stand-in Solid Edge document: " + fullName);
            return Create(app, xml, fullName);
        }

        /// <summary>The document class for the root's Type.</summary>
        internal static StandInDocument Create(StandInApplication app, XDocument xml, string fullName)
        {
            if ((string)xml.Root.Attribute("Type") == "Part") return new StandInPartDocument(app, xml, fullName);
            if ((string)xml.Root.Attribute("Type") == "Draft") return new StandInDraftDocument(app, xml, fullName);
            if ((string)xml.Root.Attribute("Type") == "Assembly") return new StandInAssemblyDocument(app, xml, fullName);
            if ((string)xml.Root.Attribute("Type") == "SheetMetal") return new StandInSheetMetalDocument(app, xml, fullName);
            return new StandInDocument(app, xml, fullName);
        }

        public void Activate() => StandInApplication.StandInDocuments.Activate(this);

        /// <summary>The document's variables: its dimensions, wherever they stand in the XML.</summary>
        public object Variables => new StandInVariables(this);

        /// <summary>The document's own attribute sets, the &lt;AttributeSet&gt; elements of the root.</summary>
        public StandInAttributeSets AttributeSets => new StandInAttributeSets(this, Root);

        /// <summary>The display of the model's PMI (3D) dimensions, the root's &lt;PMI ShowDimensions="false"/&gt; (shown without it).</summary>
        public SolidEdgeFrameworkSupport_VALRETIA.PMI PMI => new StandInPMI(this);

        /// <summary>The document's highlight sets, kept in memory while it is open.</summary>
        public HighlightSets HighlightSets { get; } = new StandInHighlightSets();

        public void Save()
        {
            StandInApplication.Events.RaiseBeforeDocumentSave(this);
            Xml.Save(FullName);
            Dirty = false;
            StandInApplication.Events.RaiseAfterDocumentSave(this);
        }

        /// <summary>Writes the document under a new name, whatever the extension, and goes on with that file.</summary>
        public void SaveAs(string NewName, object ReadOnlyEnforce = null, object CreationLocale = null, object AssemblyDocumentPath = null,
            object PartDocumentPath = null, object UpdateLinkInContainer = null, object UpdateAllLinksInContainer = null,
            object DocumentPathAndLinks = null, object UseFileSaveAsDialog = null)
        {
            FullName = System.IO.Path.GetFullPath(LocalPath(NewName));
            Save();
        }

        /// <summary>Writes a copy under another name; the document stays as it is.</summary>
        public void SaveCopyAs(string NewName) => Xml.Save(System.IO.Path.GetFullPath(LocalPath(NewName)));

        public void Close(object SaveChanges = null, object FileName = null, object RouteWorkbook = null)
        {
            if (SaveChanges is bool save && save) Save();
            StandInApplication.StandInDocuments.Remove(this);
        }
    }

    public class StandInPMI : SolidEdgeFrameworkSupport_VALRETIA.PMI
    {
        private readonly StandInDocument _doc;

        public StandInPMI(StandInDocument doc) => _doc = doc;

        public bool ShowDimensions
        {
            get => (bool?)_doc.Root.Element("PMI")?.Attribute("ShowDimensions") ?? true;
            set
            {
                XElement pmi = _doc.Root.Element("PMI");
                if (pmi == null) _doc.Root.Add(pmi = new XElement("PMI"));
                pmi.SetAttributeValue("ShowDimensions", value ? "true" : "false");
                _doc.Dirty = true;
            }
        }
    }
}
