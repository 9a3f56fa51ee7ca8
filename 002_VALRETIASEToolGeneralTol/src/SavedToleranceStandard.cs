using SolidEdgeAssembly_VALRETIA;
using SolidEdgeDraft_VALRETIA;
using SolidEdgeFramework_VALRETIA;
using SolidEdgePart_VALRETIA;
using VALRETIA.SolidEdge;

namespace VALRETIA.SETool.GeneralTol
{
    /// <summary>
    /// The general tolerance standard chosen for a document, kept in it: in a draft on its active sheet
    /// (SheetInformations), in a model on the document (ModelInformations); as attributes (the table's name, its
    /// display name and the class indices) and as a custom property holding the display name for the title block.
    /// </summary>
    internal class SavedToleranceStandard
    {
        private const string ATTR_STANDARD = "ToleranceStandard";
        private const string ATTR_DISPLAY = "ToleranceStandardDisplay";
        private const string ATTR_CLASS = "ToleranceClass";

        private readonly IToleranceInformations _Informations;

        public SavedToleranceStandard(PartDocument document) : this(new ModelInformations((SolidEdgeDocument)document)) { }
        public SavedToleranceStandard(SheetMetalDocument document) : this(new ModelInformations((SolidEdgeDocument)document)) { }
        public SavedToleranceStandard(AssemblyDocument document) : this(new ModelInformations((SolidEdgeDocument)document)) { }
        public SavedToleranceStandard(DraftDocument document) : this(new SheetInformations(document)) { }

        private SavedToleranceStandard(IToleranceInformations informations)
        {
            _Informations = informations;
        }

        /// <summary>The table's name, "" when none is saved.</summary>
        public string ToleranceStandard { get; private set; } = "";
        public string ToleranceStandardDisplay { get; private set; } = "";
        public int? ToleranceClass0Index { get; private set; }
        public int? ToleranceClass1Index { get; private set; }
        public int? ToleranceClass2Index { get; private set; }

        public void Read()
        {
            ToleranceStandard = _Informations.GetAttribute(ATTR_STANDARD);
            ToleranceStandardDisplay = _Informations.GetAttribute(ATTR_DISPLAY);
            ToleranceClass0Index = Index(_Informations.GetAttribute(ATTR_CLASS + "0"));
            ToleranceClass1Index = Index(_Informations.GetAttribute(ATTR_CLASS + "1"));
            ToleranceClass2Index = Index(_Informations.GetAttribute(ATTR_CLASS + "2"));
        }

        /// <summary>Saves the standard; all null removes it.</summary>
        public void Save(string displayName, string tableName, int? class0Index, int? class1Index, int? class2Index)
        {
            _Informations.SetAttribute(ATTR_STANDARD, tableName);
            _Informations.SetAttribute(ATTR_DISPLAY, displayName);
            _Informations.SetAttribute(ATTR_CLASS + "0", class0Index);
            _Informations.SetAttribute(ATTR_CLASS + "1", class1Index);
            _Informations.SetAttribute(ATTR_CLASS + "2", class2Index);
            _Informations.UpdateProperty(displayName);
            Read();
        }

        private static int? Index(string text)
        {
            return int.TryParse(text, out int index) ? index : (int?)null;
        }
    }

    /// <summary>Values kept in a document for the tool: attributes (null removes one) and the title block's property.</summary>
    internal interface IToleranceInformations
    {
        string GetAttribute(string attributeName);
        void SetAttribute(string attributeName, string value);
        void SetAttribute(string attributeName, int? value);
        /// <summary>Writes the property; null removes it.</summary>
        void UpdateProperty(string value);
    }

    /// <summary>The tool's values in a part, sheet-metal part or assembly: the document's attribute set VALRETIAModelInfo
    /// and its custom property _TBT_GenTol.</summary>
    internal class ModelInformations : IToleranceInformations
    {
        private const string ATTR_LIST_NAME = "VALRETIAModelInfo";
        private const string PROPERTY_NAME = "GenTol";

        private readonly SolidEdgeDocument _Document;
        private readonly VALRETIA.SolidEdge.Model.SEAttributes _AttributeHelper = new VALRETIA.SolidEdge.Model.SEAttributes { AttributeListName = ATTR_LIST_NAME };
        private readonly DocumentProperties _DocProperties;

        public ModelInformations(SolidEdgeDocument document)
        {
            _Document = document;
            _DocProperties = new DocumentProperties(document) { NamePrefix = "_TBT_" };
        }

        public string GetAttribute(string attributeName) => _AttributeHelper.GetAttributeByName(_Document, attributeName);

        public void SetAttribute(string attributeName, string value)
        {
            if (value == null)
            {
                _AttributeHelper.DeleteAttributeByName(_Document, attributeName);
                return;
            }
            _AttributeHelper.SetAttributeByName(_Document, attributeName, value);
        }

        public void SetAttribute(string attributeName, int? value) => SetAttribute(attributeName, value?.ToString());

        public void UpdateProperty(string value)
        {
            if (value == null)
                _DocProperties.DeleteProperty(PROPERTY_NAME);
            else
                _DocProperties.WriteProperty(PROPERTY_NAME, value);
        }
    }
}
