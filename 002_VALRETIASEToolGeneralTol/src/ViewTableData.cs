/*
 * Holds the view state of the tolerance form for one document: which tolerance table is current,
 * which class indices and range are selected, and the localized class and range texts shown to the
 * user. SelectTableByNameAndType is the central step. It picks a table by name and dimension type,
 * resets the class and range selections, reloads the saved standard and rebuilds both localized
 * lists. The class and range setters check indices against the current table. The Saved* members
 * mirror what ToleranceTableData persisted, and they report saved class indices only while the
 * same standard name is current.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using log4net;

using VALRETIA.CAD.GeneralTolerances;
using VALRETIA.Framework.Text;

namespace VALRETIA.SETool.GeneralTol
{
    /// <summary>
    /// all data from tables for the view can be found here
    /// </summary>
    internal class ViewTableData
    {
        #region --- attributes ---
        /// <summary>
        /// Every instance comes through the public constructor, which chains here so the lists and
        /// the logger exist before any table is selected.
        /// </summary>
        private ViewTableData()
        {
            _LocalizedClasses = new List<string>();
            _LocalizedRanges  = new List<string>();
            _Logger = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType);
        }
        private log4net.ILog _Logger;
        private readonly ToleranceTableData _TableData;
        private readonly ToolPrivateOptions _Options;
        private readonly VALRETIA.Framework.Text.NLS _Locales;

        private readonly bool _Is3D;

        /// <summary>
        /// Class 0 is always set to an index, while classes 1 and 2 are nullable and may stay
        /// unset.
        /// </summary>
        private int _CurrentClass0Index;
        private int? _CurrentClass1Index;
        private int? _CurrentClass2Index;
               
        private List<string> _SelectableTableNames;

        private VALRETIA.CAD.GeneralTolerances.GeneralToleranceData _CurrentTable;
        private VALRETIA.CAD.GeneralTolerances.GeneralToleranceData.EDimType _CurrentTableType;
        private List<string> _LocalizedClasses;
        private List<string> _LocalizedRanges;

        private string _SavedToleranceStandardDisplay;

        private string _SavedTolStandardName;
        private int? _SavedClass0Index;
        private int? _SavedClass1Index;
        private int? _SavedClass2Index;
        /// <summary>
        /// -1 means no range is selected; SelectTableByNameAndType resets to this value.
        /// </summary>
        private int _CurrentRangeIndex = -1;
        #endregion

        #region --- properties ---

        public ViewTableData(ToleranceTableData tableData, bool is3DDocument, ToolPrivateOptions pOptions, NLS localization) : this()
        {
            _TableData = tableData;
            _Options = pOptions;
            _Locales = localization;
            _Is3D = is3DDocument;
            _SelectableTableNames = new List<string>();

            //select unique names of tables for the list of the tool form
            foreach (GeneralToleranceData tData in _TableData.ToleranceTables.Values)
            {
                // Tables are keyed by name and dimension type, so one name can appear under
                // several types; only the first occurrence of each name is kept.
                if (!_SelectableTableNames.Contains(tData.Name)) 
                    _SelectableTableNames.Add(tData.Name);
            }
            if (_SelectableTableNames.Count == 0)
            {
                // An empty table set still gives the form one placeholder entry to show.
                _SelectableTableNames.Add("---");
            }
        }

        public bool Is3D { get { return _Is3D; } }

        public string CurrentStandardDisplayName
        {
            get
            {
                if (_CurrentTable == null) return "";
                return _CurrentTable.DisplayName;
            }
        }

        public int CurrentClass0Index
        {
            get { return _CurrentClass0Index; }
            set
            {
                // The index falls back to 0 when there is no table or the value is not below the
                // class count. An accepted value also writes the class name into the table's
                // DefaultClass0.
                _CurrentClass0Index = 0;
                if (CurrentTable == null) return;
                string[] classes = CurrentTable.GetClasses(0);

                if (value < classes.Length)
                {
                    _CurrentClass0Index = value;
                    CurrentTable.DefaultClass0 = classes[value];
                }
            }
        }
        public int? CurrentClass1Index
        {
            get { return _CurrentClass1Index; }
            set
            {
                
                if (CurrentTable == null)
                {
                    _CurrentClass1Index = null;
                    return;
                }

                // This stores the value before the range check, and a null value leaves
                // DefaultClass1 untouched.
                _CurrentClass1Index = value;

                if (_CurrentClass1Index == null) return;

                string[] classes = CurrentTable.GetClasses(1);

                if (value < classes.Length)
                {
                    _CurrentClass1Index = value;
                    CurrentTable.DefaultClass1 = classes[value.Value];
                }
            }
        }
        public int? CurrentClass2Index
        {
            get { return _CurrentClass2Index; }
            set
            {
                if (CurrentTable == null)
                {
                    _CurrentClass2Index = null;
                    return;
                }

                _CurrentClass2Index = value;

                if (_CurrentClass2Index == null) return;

                string[] classes = CurrentTable.GetClasses(2);

                if (value < classes.Length)
                {
                    _CurrentClass2Index = value;
                    CurrentTable.DefaultClass2 = classes[value.Value];
                }
            }
        }
        public int CurrentRangeIndex
        {
            get { return _CurrentRangeIndex; }
            set
            {
                // An index is kept only when it is below the number of localized ranges.
                // Otherwise, or without a table, it becomes -1.
                _CurrentRangeIndex = -1;
                if (_CurrentTable == null) return;
                if (value < LocalizedRanges.Length)
                {
                    _CurrentRangeIndex = value;
                }
            }
        }
        /// <summary>
        /// get the unique names of the tolerance table for stuff in the share folder
        /// </summary>
        public string[] SelectableTableNames { get { return _SelectableTableNames.ToArray(); } }

        public VALRETIA.CAD.GeneralTolerances.GeneralToleranceData CurrentTable { get { return _CurrentTable; } }
        public VALRETIA.CAD.GeneralTolerances.GeneralToleranceData.EDimType CurrentTableType { get { return _CurrentTableType; } }
        public string CurrentToleranceStandard
        {
            get
            {
                if (_CurrentTable == null) return "";
                return _CurrentTable.Name;
            }
        }

        public string[] LocalizedClasses { get { return _LocalizedClasses.ToArray(); } }
        public string[] LocalizedRanges { get { return _LocalizedRanges.ToArray(); } }

        public string SavedToleranceStandardDisplay { get { return _SavedToleranceStandardDisplay; } }
        public int? SavedClass0IndexIfSameTableStandard
        {
            get
            {
                // The saved index only applies while the current table has the same name as the
                // saved standard; a different standard gives null.
                if (CurrentToleranceStandard == _SavedTolStandardName) return _SavedClass0Index;
                return null;
            }
        }
        public int? SavedClass1IndexIfSameTableStandard
        {
            get
            {
                if (CurrentToleranceStandard == _SavedTolStandardName) return _SavedClass1Index;
                return null;
            }
        }
        public int? SavedClass2IndexIfSameTableStandard
        {
            get
            {
                if (CurrentToleranceStandard == _SavedTolStandardName) return _SavedClass2Index;
                return null;
            }
        }

        public string ReadSavedToleranceStandard()
        {
            // The out parameters fill the cached saved name and class indices. The returned string
            // becomes the display text of the saved standard.
            return _TableData.ReadTableStandard(out _SavedTolStandardName, out _SavedClass0Index, out _SavedClass1Index, out _SavedClass2Index);
        }

        public void SaveToleranceStandard()
        {
            // CurrentTable must be set, since its Name is read here. After persisting, the cache
            // is updated so the Saved*IfSameTableStandard getters match at once.
            _TableData.SaveTableStandard(CurrentStandardDisplayName, CurrentTable.Name, CurrentClass0Index, CurrentClass1Index, CurrentClass2Index);
            _SavedTolStandardName = CurrentTable.Name;
            _SavedClass0Index = CurrentClass0Index;
            _SavedClass1Index = CurrentClass1Index;
            _SavedClass2Index = CurrentClass2Index;
        }
        public void ClearSavedToleranceStandard()
        {
            // Nulls are persisted so that no standard remains saved, and the cache is cleared to
            // match.
            _TableData.SaveTableStandard(null, null, null, null, null);
            _SavedTolStandardName = null;
            _SavedClass0Index = null;
            _SavedClass1Index = null;
            _SavedClass2Index = null;
        }

        public bool SelectTable(GeneralToleranceData.EDimType tableType, out bool tableChanged)
        {
            bool rc = false;

            tableChanged = false;
            // This returns true without reselecting when the type already matches. With no current
            // standard both checks fail, so the result is false.
            if (CurrentToleranceStandard != "" && _CurrentTableType == tableType)
            {
                rc = true;
            }
            if (CurrentToleranceStandard != "" && _CurrentTableType != tableType)
            {
                tableChanged = SelectTableByNameAndType(CurrentToleranceStandard, tableType);
                rc = tableChanged;
            }
            return rc;
        }

        public bool SelectTableByNameAndType(string tableName, GeneralToleranceData.EDimType type)
        {
            bool rc = false;

            // With no tables the selection is cleared and the result is false.
            if (_TableData == null || _TableData?.ToleranceTables.Count == 0)
            {
                _CurrentTableType = 0;
                _CurrentTable = null;
                return rc;
            }

            // The dictionary key joins the name, an underscore and the enum name; for example,
            // name "A" with a type whose ToString gives "B" looks up "A_B".
            rc = _TableData.ToleranceTables.TryGetValue(tableName + "_" + type.ToString(), out VALRETIA.CAD.GeneralTolerances.GeneralToleranceData table);
            if (rc)
            {
                _CurrentTable = table;
                _CurrentTableType = type;
            }
            else
            {
                // A missing type for the table already selected under this name keeps that
                // selection and returns false without rebuilding the lists.
                if (_CurrentTable != null && _CurrentTable.Name == tableName) return rc;

                // Otherwise the first table in the dictionary becomes current and its own type is
                // adopted. The result stays false, but the lists below are rebuilt for it.
                _CurrentTable = _TableData.ToleranceTables.Values.First<GeneralToleranceData>();
                _CurrentTableType = _CurrentTable.DimensionType;
            }

            _Logger.Debug($"Select table {_CurrentTable.Name} with type {_CurrentTable.DimensionType}");

            _LocalizedClasses.Clear();
            _LocalizedRanges.Clear();

            // The setter clamps to the new table's classes and updates DefaultClass0. The range
            // index is set through its field because the range list is being rebuilt.
            CurrentClass0Index = 0;
            _CurrentRangeIndex = -1;
            _SavedToleranceStandardDisplay = ReadSavedToleranceStandard();

            foreach (RangeTolerances r in CurrentTable.Ranges)
            {
                // Limits are formatted with "0.#", so 3 gives "3" and 0.5 gives "0.5". If the
                // translation fails, the range's own "0.#" text is used.
                string range = _Locales.NLTranslate(
                    "Table", "Range", r.Range.LowerLimit.ToString("0.#"), r.Range.UpperLimit.ToString("0.#"));

                if (_Locales.LastError != "")
                    range = r.Range.ToString("0.#");

                _LocalizedRanges.Add(range);
            }

            int index = 0;
            foreach (string cl in CurrentTable.GetClasses(0))
            {
                string localizedEntry;
                // LangKeys is read with an offset of one, so class i uses LangKeys[i + 1] when
                // that entry exists and translates. For example, with three keys and three
                // classes, classes 0 and 1 can use keys 1 and 2, while class 2 takes the fallback.
                if (CurrentTable.LangKeys.Length > (index+1) )
                {
                    localizedEntry = _Locales.NLTranslate("Table", CurrentTable.LangKeys[index + 1]);
                    if (_Locales.LastError == "")
                    {
                        _LocalizedClasses.Add(localizedEntry);
                        index++;
                        continue;
                    }
                }
                // The fallback translates the raw class name under the table's Key section. If
                // that fails too, the raw class name is shown.
                localizedEntry = _Locales.NLTranslate(CurrentTable.Key, cl);
                if (_Locales.LastError != "") 
                    localizedEntry = cl;
                _LocalizedClasses.Add(localizedEntry);
                index++;
            }

            // Class 1 is restored from the saved standard only for the same table name; otherwise
            // it becomes null. The field is set directly, so DefaultClass1 is not written.
            _CurrentClass1Index = SavedClass1IndexIfSameTableStandard;

            return rc;
        }

        #endregion
    }
}
