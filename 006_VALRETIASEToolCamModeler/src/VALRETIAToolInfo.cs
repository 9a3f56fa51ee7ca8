using System;
using System.Windows.Forms;
using System.Reflection;
using System.IO;

using VALRETIA;
using VALRETIA.ToolsBase;
using VALRETIATool;
using VALRETIATool.VALRETIAToolInterfaces2;
using VALRETIA.Framework.Text;
using VALRETIA.SETool.Common;
using VALRETIA.SETool.CamModeler.CAM;

namespace VALRETIA.SETool.CamModeler
{
    /// <summary>
    /// This is the interface class for providing generic tool information.
    /// </summary>
	public class VALRETIAToolInfo : IPBUToolInfo
    {

        #region private members
        // Language handling
        private NLS _NLS = null;
        private static string _ToolName = "CAM Modeler";
        private string _ToolDescription = "Build minimum/maximum/centered 3D model from dimension tolerances";
        // Language
        private string _Culture;
        #endregion

        #region interface IPBUToolInfo

        /// <summary>
        /// Return actual Language
        /// </summary>
        /// <returns></returns>
        public string GetLanguage()
        {
            // Language used for the NLS instance is initialized.
            if (_NLS == null)
            {
                _NLS = new NLS();
                _Culture = SetMyLanguage("en-US");
            }
            return _Culture;

        }

        /// <summary>
        /// Set actual Language
        /// </summary>
        /// <param name="Language"></param>
        /// <returns></returns>
        public void SetLanguage(string Language)
        {
            // Language used for the NLS instance is set.
            if (_NLS == null)
            {
                _NLS = new NLS();
            }
            _Culture = SetMyLanguage(Language);
        }

        /// <summary>
        /// short tool name (7 characters)
        /// </summary>
        /// <returns></returns>
        public string GetToolShortName()
        {
            return "CamMod";
        }

        /// <summary>
        /// Get tool name
        /// </summary>
        /// <returns></returns>
        public string GetToolName()
        {
            return _ToolName;
        }

        /// <summary>
        /// Get description
        /// </summary>
        /// <returns></returns>
        public string GetToolDescription()
        {
            return _ToolDescription;
        }

        /// <summary>
        /// Get unique key in registry!
        /// </summary>
        /// <returns></returns>
        public string GetToolKey()
        {
            return "{B3CA5138-A622-492d-B9E8-E15FEBFE5B96}";
        }

        /// <summary>
        /// Return the tool index
        /// Note: For rebuilding the example, the tool index must not follow an index that is already registered!
        /// </summary>
        /// <returns></returns>
        public int GetToolIndex()
        {
            return ToolBase.MY_TOOL_INDEX;
        }

        /// <summary>
        /// Return the SolidEdge-Version on which the tool is running.
        /// </summary>
        /// <returns></returns>
        public int GetToolSEVersion()
        {
            return ToolBase.MY_SE_VERSION;
        }
        #endregion

        #region Inits
        /// <summary>
        /// Sets the language globally for this tool.
        /// The language string passed in - e.g. Language = "de-DE" means "German", Language = "en-US" means "English.
        /// </summary>
        /// <param name="Culture"></param>
        /// <returns></returns>
        private string SetMyLanguage(string Culture)
        {
            int RC = 0;
            string MyLanguage = "";

            _NLS.LangFilePath = "";
            _NLS.AppName = "CamMod";
            string thisDLLpath = Path.GetDirectoryName(Assembly.GetExecutingAssembly().GetModules()[0].FullyQualifiedName);
            _NLS.LangFilePath = ToolBaseFunctions.GetLanguageSource(thisDLLpath);
            _NLS.Language = Culture;
            MyLanguage = _NLS.Language;
            if (_NLS.LastError != "")
            {
                MessageBox.Show("Language file error: " + _NLS.LastError, "CAM Modeler",
                         MessageBoxButtons.OK,
                         MessageBoxIcon.Warning);

                // fall back
                if (Culture != "en-US")
                {
                    _NLS.Language = "en-US";
                    if (_NLS.LastError != "")
                    {
                        MessageBox.Show("Language file error: " + _NLS.LastError, "CAM Modeler",
                         MessageBoxButtons.OK,
                         MessageBoxIcon.Warning);
                        MyLanguage = "";
                    }
                    else
                    {
                        MyLanguage = "en-US";
                    }
                }
            }

            _ToolName = _NLS.GetNLString("VALRETIATool.ToolName", ref RC);
            if (RC > 0)
            {
                _ToolName = "CAM Modeler";
            }
            _ToolDescription = _NLS.GetNLString("VALRETIATool.ToolDesc", ref RC);
            if (RC > 0)
            {
                _ToolDescription = "Build minimum/maximum/centered 3D model from dimension tolerances";
            }

            return MyLanguage;
        }

        /// <summary>
        /// Show a Message box if there is an language file error
        /// </summary>
        /// <param name="RC"></param>
        /// <param name="Tip"></param>
        /// <param name="FoundError"></param>
        private void ShowLangFileError(int RC, string Tip, ref bool FoundError)
        {
            string ErrText = "";

            if (RC != 0)
            {
                if (RC == (int)ToolBaseFunctions.NLSError.NLS_NOT_FOUND)
                {
                    ErrText = "Key: " + Tip + " not found";
                }
                else if (RC == (int)ToolBaseFunctions.NLSError.NLS_SUBTITUDE_ERROR)
                {
                    ErrText = "Substitute error: " + Tip;
                }
                else if (RC == (int)ToolBaseFunctions.NLSError.NLS_VALUE_ERROR)
                {
                    ErrText = "Value error: " + Tip;
                }

                MessageBox.Show(ErrText, "CAM Modeler",
                         MessageBoxButtons.OK,
                         MessageBoxIcon.Warning);

                FoundError = true;
            }
        }
        #endregion
    }
}
