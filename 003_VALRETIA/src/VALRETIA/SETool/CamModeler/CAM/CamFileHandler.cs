/*
 * Produces the CAM output document from the active Solid Edge document. For an assembly, or for a
 * part in GenerateInPlace mode, the active document itself becomes CamDocument. Otherwise the part
 * is saved as a temp copy and reopened, its reference planes are hidden and the view fitted, and
 * its properties are set. In GenerateFromPartCopy mode the copy is also moved to synchronous
 * modeling. CloseCAMFile later saves CamDocument under the target name, closes it, deletes the
 * temp file and reactivates the previous document, so it must follow a successful CreateCAMFile.
 */
using System;
using System.IO;
using System.Reflection;
using VALRETIA.Framework.Text;
using VALRETIA.SETool.Common;
using log4net;
using SolidEdgeAssembly_VALRETIA;
using SolidEdgeFramework_VALRETIA;
using SolidEdgePart_VALRETIA;

namespace VALRETIA.SETool.CamModeler.CAM
{
    internal partial class CamFileHandler
    {
        #region Properties

        /// <summary>
        /// Holds the temp and target naming state; it is built once from the model options in the
        /// constructor.
        /// </summary>
        internal CamFileInfo FileInfos { get; private set; }

        /// <summary>
        /// Null until CreateCAMFile succeeds, and null again after CloseCAMFile succeeds;
        /// CloseCAMFile treats null as nothing to save.
        /// </summary>
        internal SolidEdgeFramework_VALRETIA.SolidEdgeDocument CamDocument { get; private set; }

        internal Messages UserMessages
        {
            get { return _mesg; }
        }

        #endregion

        #region Private members

        private Messages _mesg;
        private ModelOptions _modelConfig;
        /// <summary>
        /// Assigned only on the copy path of the part overload of CreateCAMFile; CloseCAMFile calls
        /// DoIdle and sets DisplayAlerts through it.
        /// </summary>
        private SolidEdgeFramework_VALRETIA.Application _seAppl;
        /// <summary>
        /// Created inside CreateCAMFile, so the private helpers and CloseCAMFile log only after a
        /// CreateCAMFile call.
        /// </summary>
        private ILog _logger;

        #endregion

        #region Constructors

        public CamFileHandler(
            ModelOptions modelConfig,
            NLS toolNls,
            Messages userMessages)
        {
            this._modelConfig = modelConfig;
            this._mesg = userMessages;
            this.FileInfos = new CamFileInfo(modelConfig);
        }
        #endregion

        #region Internal

        internal bool CreateCAMFile(AssemblyDocument activeDocument)
        {
            // Cleared first so that a failed call leaves no document from an earlier run.
            CamDocument = null;
            _logger = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType);
            if (activeDocument == null) return false;
            // The assembly itself is the CAM document; no files are copied or named.
            CamDocument = activeDocument as SolidEdgeFramework_VALRETIA.SolidEdgeDocument;

            return true;
        }

        internal bool CreateCAMFile(
            PartDocument activeDocument,
            out bool forcePMIDriving)
        {
            CamDocument = null;
            forcePMIDriving = false;
            _logger = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType);
            if (activeDocument == null) return false;

            // In-place generation works on the open part, so the temp and target file steps below
            // are skipped.
            if (_modelConfig.GenerateMode == CamWorker.EModelGenerateMode.GenerateInPlace)
            {
                CamDocument = activeDocument as SolidEdgeFramework_VALRETIA.SolidEdgeDocument;
                return true;
            }

            // SetFileName must come first, because SetTargetPath takes the folder from
            // CurrentFileName when no user path is set; both calls rebuild TempFileName.
            FileInfos.SetFileName(activeDocument.FullName);
            FileInfos.SetTargetPath(_modelConfig.UserDefinedPath, _modelConfig.OutFilePath);
            // TargetFileName is rebuilt from CurrentFileName and the options on every read, and it
            // is empty when no file name could be built.
            if (FileInfos.TargetFileName == string.Empty)
            {
                _logger.Error("No target file name");
                return false;
            }

            try
            {
                _seAppl = activeDocument.Application;
            }
            catch (Exception ex)
            {
                _logger.Error("Fail to get App:", ex);
                return false;
            }

            // The active document must not be the temp file itself, because that file is deleted
            // and written again in the next steps.
            if (activeDocument.FullName == FileInfos.TempFileName)
            {
                _mesg.Show("CloseTempFile", VALRETIA.SETool.Common.Messages.ESeverity.Error, "Messages");
                return false;
            }

            // Passing true lets PrepareFiles ask the user before an existing target file is
            // deleted.
            if (!PrepareFiles(FileInfos.TempFileName, true))
            {
                _logger.Error("User refused to delete target file");
                return false; // user refused to delete target file
            }

            // Alerts are suppressed only for the save and reopen, and they are restored on both
            // the failure and the success path.
            _seAppl.DisplayAlerts = false;

            PartDocument newPart =
                SaveActiveDocumentAsTempFile(_seAppl, activeDocument, FileInfos.TempFileName);
            if (newPart == null)
            {
                _seAppl.DisplayAlerts = true;
                return false; // Fail in save as Temp file
            }

            // CamDocument is set before the preparation steps, so a failure below returns false
            // with CamDocument still pointing at the opened temp document.
            CamDocument = newPart as SolidEdgeFramework_VALRETIA.SolidEdgeDocument;
            _seAppl.DisplayAlerts = true;

            if (!PrepareNewPart(newPart))
            {
                _mesg.Show("Prepare of CAM file failed");
                return false;
            }

            if (!SetProperties(newPart))
            {
                _logger.Warn("SetProperties failed");
                return false;
            }

            // Only a part-copy model is moved to synchronous modeling; after that the caller is
            // told to drive the model by PMI.
            if (_modelConfig.GenerateMode == CamWorker.EModelGenerateMode.GenerateFromPartCopy)
            {
                if (!MoveModelToSync(newPart))
                {
                    _mesg.Show("Move model to Synchronous failed");
                    return false;
                }

                forcePMIDriving = true; // for GenerateFromPartCopy mode only
            }
            return true;
        }

        internal bool CloseCAMFile(PartDocument previousDocument)
        {
            // With no CAM document there is nothing to save, and the call counts as success.
            if (CamDocument == null) return true;

            // On failure CamDocument is not cleared, and the previous document is not reactivated.
            if (!SaveCAMPartAndDeleteTmpFile(CamDocument, FileInfos.TempFileName))
            {
                _seAppl.DoIdle();
                _logger.Error("SaveCAMPart failed.");
                _seAppl.DisplayAlerts = true;
                return false;
            }
            // CamDocument is cleared only after a successful save, close and temp-file delete.
            _seAppl.DoIdle();
            CamDocument = null;

            previousDocument.Activate();

            _seAppl.DisplayAlerts = true;
            _logger.Info("End generate CAM file.");
            return true;
        }
        #endregion Internal

        #region Private methods

        /// <summary>
        /// Preparing the output files (temporary and target)
        /// Deleting an existing target file.
        /// </summary>
        private bool PrepareFiles(string tempFilename, bool askTargetDelete)
        {
            string fullFilename = FileInfos.FullTargetFileName;
            // Defaults to Yes, so an existing target is deleted without asking when message forms
            // are disabled.
            System.Windows.Forms.DialogResult dlgResult = System.Windows.Forms.DialogResult.Yes;

            // A leftover temp file is deleted first; if that delete throws, the error is shown and
            // false is returned before the target file is checked.
            if (File.Exists(tempFilename))
            {
                try
                {
                    File.Delete(tempFilename);
                }
                catch (Exception ex)
                {
                    _mesg.Show("ErrorFileDelete", Messages.ESeverity.Error, "Messages", tempFilename, ex.Message);
                    return false;
                }
            }

            if (File.Exists(fullFilename))
            {
                if (askTargetDelete)
                {
                    // If DoMessageForm is false, no question is asked and dlgResult stays Yes.
                    if (_mesg.DoMessageForm)
                        dlgResult = _mesg.GetAnswer("AskFileOverwrite", System.Windows.Forms.MessageBoxButtons.YesNo, "Messages", fullFilename);
                }
                else
                {
                    dlgResult = System.Windows.Forms.DialogResult.Yes;
                }

                // Only Yes deletes the target file; No returns false and leaves both files in
                // place.
                if (dlgResult == System.Windows.Forms.DialogResult.Yes)
                {
                    try
                    {
                        File.Delete(fullFilename);
                    }
                    catch (Exception ex)
                    {
                        _mesg.Show("ErrorFileDelete", Messages.ESeverity.Error, "Messages", FileInfos.TargetFileName, ex.Message);
                        return false;
                    }
                }
                else
                    return false; // Cancel
            }

            return true;
        }

        private PartDocument SaveActiveDocumentAsTempFile(
            SolidEdgeFramework_VALRETIA.Application SEApp,
            SolidEdgePart_VALRETIA.PartDocument oDoc,
            string TempFileName)
        {
            try
            {
                _logger.Info("Use temporary file: " + TempFileName);
                // SaveCopyAs writes the copy while the active document keeps its own name; the
                // copy is then opened from disk as a separate document.
                oDoc.SaveCopyAs(TempFileName);
                object dynObj = Type.Missing;
                return (PartDocument)SEApp.Documents.Open(TempFileName,
                    8, dynObj, dynObj, dynObj, dynObj);
            }
            catch (Exception ex)
            {
                // Any failure in the save or the open is shown to the user and reported as null,
                // and the caller then restores alerts.
                _mesg.Show("ErrorFileSave", Messages.ESeverity.Error, "Messages", TempFileName, ex.Message);
                return null;
            }
        }

        private bool PrepareNewPart(PartDocument oNewDoc)
        {
            try
            {
                // Hides every reference plane in the copy; an exception here or in the view fit
                // gives false.
                foreach (SolidEdgePart_VALRETIA.RefPlane oRefPlane in oNewDoc.RefPlanes)
                    oRefPlane.Visible = false;

                ((Window)oNewDoc.Windows.Item(1)).View.Fit();
                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }

        private bool SaveCAMPartAndDeleteTmpFile(
            SolidEdgeFramework_VALRETIA.SolidEdgeDocument newDocument,
            string tempFilename)
        {
            try
            {
                // FullTargetFileName is built when this runs; it is empty when the target path or
                // the target file name is empty.
                newDocument.SaveAs(
                                 this.FileInfos.FullTargetFileName,
                                 Type.Missing,
                                 Type.Missing,
                                 Type.Missing,
                                 Type.Missing,
                                 Type.Missing,
                                 Type.Missing,
                                 Type.Missing,
                                 Type.Missing);

                newDocument.Application.DoIdle();
                // The first argument false closes without saving again, because SaveAs has just
                // written the target file.
                newDocument.Close(false, Type.Missing, Type.Missing);

                try
                {
                    newDocument = null;
                    // The temp file is deleted only after the document has been closed; while the
                    // document is open the file is still in use.
                    File.Delete(tempFilename);
                    return true;
                }
                catch (Exception ex)
                {
                    _mesg.Show("ErrorFileDelete", Messages.ESeverity.Error, "Messages", tempFilename, ex.Message);
                    return false;
                }
            }
            catch (Exception ex)
            {
                _mesg.Show("ErrorFileDelete", Messages.ESeverity.Error, "Messages", tempFilename, ex.Message);
                return false;
            }
        }

        // Move PartCopy model to synchronous
        private bool MoveModelToSync(SolidEdgePart_VALRETIA.PartDocument CamDoc)
        {
            // Expects the first feature of the first model in the copied part to be the
            // copied-part feature.
            CopiedPart cPart =
                (CopiedPart)CamDoc.Models.Item(1).Features.Item(1);
            // Only a copied part in ordered modeling mode can be moved; in any other mode the
            // method returns false.
            if (cPart == null || cPart.ModelingModeType != ModelingModeConstants.seModelingModeOrdered)
            {
                return false;
            }
            double LinTol = 0;
            bool MoveSelectedCopy = true;
            bool MoveSelectedVars = true;
            Array FixupNameArray = null;
            Array FixupOptionArray = null;

            // Empty string arrays are passed by reference as the fixup lists the move call
            // expects.
            FixupNameArray = Array.CreateInstance(typeof(string), 0);
            FixupOptionArray = Array.CreateInstance(typeof(string), 0);
            int error = 0;
            int warningCount = 0;
            CamDoc.MoveToSynchronous(
                cPart,
                MoveSelectedCopy,
                MoveSelectedVars,
                ref error,
                ref FixupNameArray,
                ref warningCount,
                ref FixupOptionArray,
                ref LinTol);
            // Success depends only on the returned error code being zero; warningCount is not
            // checked.
            return error == 0;
        }
        #endregion Private methods
    }
}
