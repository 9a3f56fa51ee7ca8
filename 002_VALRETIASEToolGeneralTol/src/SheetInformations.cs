/*
 * Keeps per-sheet tolerance data for a draft document in two places: an attribute set on each
 * working sheet and a custom document property named after the sheet. Each attribute set is
 * stamped with the sheet's Key and name, and readers treat a set whose stored SheetID differs from
 * the sheet's current Key as absent. Most public methods act on the active sheet. Attribute reads,
 * writes and deletes do nothing for a null sheet or for a sheet outside the working section.
 * UpdateSheetInformations reconciles the properties with the sheets after renames or deletions,
 * using the stored sheet name to find the old property.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using SolidEdgeFramework_VALRETIA;
using SolidEdgeDraft_VALRETIA;
using VALRETIA.SolidEdge;

namespace VALRETIA.SETool.GeneralTol
{
    internal class SheetInformations : IToleranceInformations
    {
        private DraftDocument _DraftDoc;
        private SheetGroup _SheetGroup = null;
        /// <summary>
        /// Reads and writes attributes inside the set named ATTR_LIST_NAME; the list name is set
        /// once in the constructor.
        /// </summary>
        private VALRETIA.SolidEdge.Model.SEAttributes _AttributeHelper = null;
        /// <summary>
        /// Holds the custom properties, whose names are the sheet names passed to WriteProperty;
        /// the constructor gives it a name prefix.
        /// </summary>
        private DocumentProperties _DocProperties = null;

        // Attribute und Property-Namen
        const string ATTR_LIST_NAME = "VALRETIASheetInfo";
        /// <summary>
        /// Written into every attribute set next to the payload, so a set can be checked against
        /// the sheet it sits on.
        /// </summary>
        const string ATTR_SHEET_ID = "SheetID";
        const string ATTR_SHEET_NAME = "SheetName";

        private SheetInformations()
        {
        }

        // get the sheet group of the draft document
        public SheetInformations(DraftDocument draftDoc)
        {
            _DraftDoc = draftDoc;

            // Only the first sheet group is taken, here and in UpdateSheetInformations.
            SheetGroups sheetGroups = _DraftDoc.SheetGroups as SheetGroups;
            _SheetGroup = sheetGroups.Item(1);


            // dein Helferobjekt
            _AttributeHelper = new VALRETIA.SolidEdge.Model.SEAttributes();
            _AttributeHelper.AttributeListName = ATTR_LIST_NAME;

            _DocProperties = new DocumentProperties((SolidEdgeDocument)_DraftDoc);
            _DocProperties.NamePrefix = "_TBT_GenTol";
        }


        // Prüft, ob das aktive Sheet das Attribut besitzt
        public bool HasAttribute()
        {
            Sheet activeSheet = _DraftDoc.ActiveSheet;
            if (activeSheet == null)
                return false;

            return HasAttribute(activeSheet);
        }

        /// <summary>
        /// Returns false when the sheet has no attribute set at all, or when the stored SheetID
        /// differs from the sheet's own Key.
        /// </summary>
        public bool HasAttribute(Sheet sheet)
        {
            // Wenn die Attribut-Liste nicht existiert, kann es nicht gesetzt sein
            if (!sheet.IsAttributeSetPresent[ATTR_LIST_NAME])
                return false;

            // Prüfen, ob die SheetID passt
            if (_AttributeHelper.GetAttributeByName(sheet, ATTR_SHEET_ID) == sheet.Key)
                return true;

            return false;
        }


        public void SetAttribute(string attributeName, string value)
        {
            Sheet activeSheet = _DraftDoc.ActiveSheet;
            SetAttribute(activeSheet, attributeName, value);
        }
        
        public void SetAttribute(Sheet sheet, string attributeName, string value)
        {
            if (sheet == null)
                return;
            // Only working-section sheets carry the data; for any other section the call does
            // nothing.
            if (sheet.SectionType != SheetSectionTypeConstants.igWorkingSection)
                return;

            // A null value removes the attribute. DeleteAttribute works on the active sheet, not
            // on the sheet argument.
            if (value == null)
            {
                DeleteAttribute(attributeName);
                return;
            }

            // The set is created before writing. SheetID and SheetName are rewritten on every
            // call, so after each write they match the sheet's current Key and name.
            _AttributeHelper.CreateAttrSet(sheet);

            // Sheet-Informationen setzen
            _AttributeHelper.SetAttributeByName(sheet, ATTR_SHEET_ID, sheet.Key);
            _AttributeHelper.SetAttributeByName(sheet, ATTR_SHEET_NAME, sheet.Name);
            _AttributeHelper.SetAttributeByName(sheet, attributeName, value);
        }

        /// <summary>
        /// Stores the number as text on the active sheet, so 2 becomes "2"; null deletes the
        /// attribute instead.
        /// </summary>
        public void SetAttribute(string attributeName, int? value)
        {

            if (value == null)
            {
                DeleteAttribute(attributeName);
                return;
            }

            SetAttribute(attributeName, value.ToString());
        }

        public string GetAttribute(string attributeName)
        {
            Sheet activeSheet = _DraftDoc.ActiveSheet;
            return GetAttribute(activeSheet, attributeName);
        }
        
        /// <summary>
        /// Returns "" for a null sheet, a non-working section or a SheetID mismatch, so callers
        /// read "" as no data.
        /// </summary>
        private string GetAttribute(Sheet sheet, string attributeName)
        {
            string att = "";
            if (sheet == null)
                return att;
            if (sheet.SectionType != SheetSectionTypeConstants.igWorkingSection)
                return att;

            // Prüfen, ob die SheetID passt
            if (_AttributeHelper.GetAttributeByName(sheet, ATTR_SHEET_ID) == sheet.Key)
                att = _AttributeHelper.GetAttributeByName(sheet, attributeName);
            return att;
        }

        public string GetSheetNameAttribute()
        {
            Sheet activeSheet = _DraftDoc.ActiveSheet;
            return GetAttribute(activeSheet,ATTR_SHEET_NAME);
        }


        public void UpdateSheetInformations()
        {
            // loop all sheets and update custom properties if a blatt was renamed
            // delete custom properties when a blatt is deleted

            SheetGroups sheetGroups = _DraftDoc.SheetGroups as SheetGroups;

            SheetGroup sgGeneral = sheetGroups.Item(1);

            // we need it later so that we can compare
            List<string> customPropertyList = _DocProperties.GetCustomPropertyNames();
            // customPropertyList is taken before any write, so names written during the loop are
            // unseen by the deletion pass. Every current sheet name is collected here to decide
            // which properties survive.
            List<string> sheetNameForPropertyList = new List<string>();

            foreach (Sheet actSheet in sgGeneral.Sheets)
            {
                string Sheetname = actSheet.Name;
                sheetNameForPropertyList.Add(Sheetname);

                string SheetPropertyName = GetAttribute(actSheet, ATTR_SHEET_NAME);

                // An empty result means the sheet has no usable attribute set: either it never got
                // one, or its SheetID does not match.
                if (SheetPropertyName == "")
                {
                    // sheet without attribute: remove a property with its name
                    if (customPropertyList.Contains(Sheetname))
                        _DocProperties.DeleteProperty(Sheetname);
                    continue;
                }

                // sheet was renamed: move the property to the new sheet name
                if (SheetPropertyName != Sheetname)
                {
                    // Example: a sheet whose stored name is "Sheet1" but is now called "Detail"
                    // gets the content of property "Sheet1" written to "Detail" and its SheetName
                    // attribute updated. The "Sheet1" property is then removed by the pass below,
                    // unless a current sheet is still named "Sheet1".
                    string PropertyContent = _DocProperties.ReadProperty(SheetPropertyName);
                    SetAttribute(actSheet, ATTR_SHEET_NAME, Sheetname);
                    _DocProperties.WriteProperty(Sheetname, PropertyContent);
                }
            }

            // remove all the old property set names
            foreach (string prefixName in customPropertyList)
            {
                // Any property name that matches no current sheet name is deleted, which also
                // drops the properties of deleted sheets.
                bool found = false;
                foreach (string BlattName in sheetNameForPropertyList)
                {
                    if (prefixName == BlattName)
                    {
                        found = true;
                        break;
                    }
                }
                if (found == false)
                {
                    _DocProperties.DeleteProperty(prefixName);
                }
            }
        }

        /// <summary>
        /// Acts only on the active sheet, and only if it is in the working section; otherwise
        /// nothing happens.
        /// </summary>
        public void DeleteAttribute(string attributeName)
        {
            Sheet activeSheet = _DraftDoc.ActiveSheet;
            if (activeSheet == null)
                return;
            if (activeSheet.SectionType != SheetSectionTypeConstants.igWorkingSection)
                return;
            _AttributeHelper.DeleteAttributeByName(activeSheet, attributeName);
        }

        /// <summary>
        /// The property is keyed by the active sheet's current name, and a null value deletes it.
        /// Unlike the attribute methods, no section check is made here.
        /// </summary>
        public void UpdateProperty(string value)
        {
            Sheet activeSheet = _DraftDoc.ActiveSheet;
            if (activeSheet == null)
                return;
            if (value == null)
            {
                _DocProperties.DeleteProperty(activeSheet.Name);
                return;
            }
            _DocProperties.WriteProperty(activeSheet.Name, value);
        }
    }
}
