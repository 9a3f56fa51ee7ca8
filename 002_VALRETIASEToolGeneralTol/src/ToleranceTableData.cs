/*
 * Loads every GenTol*.csv file from the configuration directory into GeneralToleranceData tables
 * keyed by each table's Key. It also passes reads and saves of the chosen tolerance standard
 * through to a SavedToleranceStandard. The constructor does all the loading. A missing or empty
 * directory leaves the dictionary empty and shows a warning box. A file whose Key is already
 * present is skipped and a translated message goes to TableNameErrors. A file that throws while
 * loading is only logged. Callers read ToleranceTables and TableNameErrors afterwards; parser
 * errors stay inside each loaded table.
 */
using VALRETIA.CAD.GeneralTolerances;
using VALRETIA.SolidEdge;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;

namespace VALRETIA.SETool.GeneralTol
{
    internal class ToleranceTableData
    {
        private log4net.ILog _logger;
        private Dictionary<string, GeneralToleranceData> _ToleranceTables;
        private List<string> _tableErrors;
        private SavedToleranceStandard _SavedStandard;

        /// <summary>
        /// The public constructor chains to this one, so the logger and both collections exist
        /// before loading starts, even when no files are found.
        /// </summary>
        private ToleranceTableData()
        {
            _logger = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType);

            _ToleranceTables = new Dictionary<string, GeneralToleranceData>();
            _tableErrors = new List<string>();
        }

        public ToleranceTableData(string configurationDirectory, SavedToleranceStandard savedStandard, Framework.Text.NLS toolNLS)
            : this()
        {
            _logger.Info("Load tolerance data from " + configurationDirectory);

            _SavedStandard = savedStandard;

            List<String> lFiles = GetFilesFromPreferencePath(configurationDirectory);
            // With no files the constructor returns early and ToleranceTables stays empty;
            // InitStep then stops the command.
            if (lFiles.Count == 0)
            {
                _logger.Error("No General Tolerance data files found in " + configurationDirectory + ".");

                MessageBox.Show(
                    toolNLS.NLTranslate("MessageText", "NoToleranceFilesFound", configurationDirectory),
                    toolNLS.NLTranslate("Cmd1", "CmdToolTip"),
                    MessageBoxButtons.OK,
                    MessageBoxIcon.Warning);
                return;
            }

            foreach (String sFile in lFiles)
            {
                _logger.Debug("Load file " + sFile);

                try
                {
                    GeneralToleranceData actTable = new GeneralToleranceData();
                    actTable.SourceFile = sFile;
                    // The file is opened read-only, and both stream and reader are disposed before
                    // the table is added.
                    using (FileStream inStream = new FileStream(sFile, FileMode.Open, FileAccess.Read))
                    {
                        using (TextReader loadText = new StreamReader(inStream))
                        {
                            actTable.Load(loadText);
                        }
                    }

                    _logger.Debug(string.Format("Add tolerance data for {0} ({1})", actTable.Name, actTable.DimensionType));

                    // The first file loaded with a given Key is kept and later ones are reported.
                    // Directory.GetFiles guarantees no order, so the code does not fix which file
                    // is kept.
                    if (_ToleranceTables.Keys.Contains<string>(actTable.Key))
                    {
                        _logger.Error(string.Format("Duplicate name: {0} ({1}) in file {2})", 
                            actTable.Name, actTable.DimensionType, Path.GetFileName(actTable.SourceFile)));
                        _tableErrors.Add(toolNLS.NLTranslate("MessageText", "DuplicateFileFound", 
                            actTable.Name, actTable.DimensionType.ToString(), Path.GetFileName(actTable.SourceFile)));
                        continue;
                    }

                    _ToleranceTables.Add(actTable.Key, actTable);
                }
                catch (Exception exp)
                {
                    // A failed file is logged but not added to TableNameErrors, so ShowErrors
                    // reports nothing for it.
                    _logger.Error("Load file " + sFile + " failed: " + exp.Message);
                }
            }
        }

        public Dictionary<string, GeneralToleranceData> ToleranceTables { get { return _ToleranceTables; } }


        /// <summary>
        /// Re-reads the stored standard on every call. Without a saved standard, all outputs are
        /// null or empty and the returned display name is "".
        /// </summary>
        public string ReadTableStandard(out string TolStandardName, out int? Class0Index, out int? Class1Index, out int? Class2Index)
        {
            if (_SavedStandard == null)
            {
                TolStandardName = "";
                Class0Index = null;
                Class1Index = null;
                Class2Index = null;
                return "";
            }
            _SavedStandard.Read();
            TolStandardName = _SavedStandard.ToleranceStandard;
            Class0Index = _SavedStandard.ToleranceClass0Index;
            Class1Index = _SavedStandard.ToleranceClass1Index;
            Class2Index = _SavedStandard.ToleranceClass2Index;
            return _SavedStandard.ToleranceStandardDisplay;

        }

        /// <summary>
        /// Does nothing when no SavedToleranceStandard was given.
        /// </summary>
        public void SaveTableStandard(string displayName, string tableName, int? class0Index, int? class1Index, int? class2Index)
        {
            if (_SavedStandard == null)
                return;

            _SavedStandard.Save(displayName, tableName, class0Index, class1Index, class2Index);
        }

        public List<string> TableNameErrors
        {
            get { return _tableErrors; }
        }

        private List<string> GetFilesFromPreferencePath(String directoryPath)
        {
            List<string> files = new List<string>();

            if (!Directory.Exists(directoryPath))
                return files;

            // The pattern matches names that start with GenTol and end in .csv, such as
            // GenTol_ISO.csv; only the top directory is searched.
            foreach (string f in Directory.GetFiles(directoryPath, "GenTol*.csv"))
            {
                files.Add(f);
            }

            return files;
        }

    }
}
