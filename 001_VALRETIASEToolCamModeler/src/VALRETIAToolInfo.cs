/*
 * Supplies the host with the tool's identity: short name, localized name and description, index,
 * key and required version. An NLS instance is created on first use and loaded with the requested
 * language. SetMyLanguage then replaces the static name and the instance description with
 * localized strings, falling back to built-in English text when a lookup fails.
 */
using VALRETIA.Framework.Text;
using VALRETIA.ToolsBase;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using log4net;


namespace VALRETIA.SETool.CamModeler
{
    public class VALRETIAToolInfo : global::VALRETIATool.VALRETIAToolInterfaces2.IPBUToolInfo
    {
        private string _ToolDescription = "Build minimum/maximum/centered 3D model from dimension tolerances";
        /// <summary>
        /// Static, so a localized name set by one instance is seen by all.
        /// </summary>
        private static string _ToolName = "CAM Modeler";
        private NLS _NLS;
        private string _culture;
        #region IPBUToolInfo Members

        /// <summary>
        /// Only the first call loads en-US; later calls return the cached culture without
        /// reloading.
        /// </summary>
        public string GetLanguage()
        {
            if (_NLS == null)
            {
                _NLS = new NLS();
                _culture = SetMyLanguage("en-US");
            }
            return _culture;
        }

        /// <summary>
        /// Unlike GetLanguage, this reloads the language file on every call.
        /// </summary>
        public void SetLanguage(string Language)
        {
            if (_NLS == null)
            {
                _NLS = new NLS();

            }
            _culture = SetMyLanguage(Language);
        }

        public string GetToolShortName()
        {
            return "CamMod_2";
        }

        public string GetToolName()
        {
            return _ToolName;
        }

        public string GetToolDescription()
        {
            return _ToolDescription;
        }

        public int GetToolIndex()
        {
            return ToolBase.MY_TOOL_INDEX;
        }

        public string GetToolKey()
        {
            return "{B3CA5138-A622-492d-B9E8-E15FEBFE5B96}";
        }

        public int GetToolSEVersion()
        {
            return ToolBase.MY_SE_VERSION;
        }

        #endregion

        #region private methods

        /// <summary>
        /// Returns the requested culture, "en-US" after a successful fallback, or an empty string
        /// when English also fails. With no error it returns what NLS reports as the language.
        /// </summary>
        private string SetMyLanguage(string Culture)
        {
            int RC = 0;
            string lang = "";

            _NLS.LangFilePath = "";
            _NLS.AppName = "CamMod_2";

            string myPath = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().GetModules()[0].FullyQualifiedName);
            _NLS.LangFilePath = ToolBaseFunctions.GetLanguageSource(myPath);

            _NLS.Language = Culture;
            lang = _NLS.Language;

            // Errors are shown to the user. The English fallback is tried only when another
            // culture was requested.
            if (_NLS.LastError != "")
            {
                MessageBox.Show("Language file error: " + _NLS.LastError, "CAM Modeler", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                if (Culture != "en-US")
                {
                    _NLS.Language = "en-US";
                    if (_NLS.LastError != "")
                    {
                        MessageBox.Show("Language file error: " + _NLS.LastError, "CAM Modeler", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                        lang = "";
                    }
                    else
                    {
                        lang = "en-US";
                    }
                }
            }

            // A positive RC means the lookup failed, and the built-in English text is used
            // instead.
            _ToolName = _NLS.GetNLString("VALRETIATool.ToolName", ref RC);
            if (RC > 0)
            {
                _ToolName = "CAM Modeler";
            }

            // RC is overwritten by this second lookup, so each fallback depends only on its own
            // call.
            _ToolDescription = _NLS.GetNLString("VALRETIATool.ToolDesc", ref RC);
            if (RC > 0)
            {
                _ToolDescription = "Build minimum/maximum/centered 3D model from dimension tolerances";
            }

            return lang;
        }

        /// <summary>
        /// Same code-to-message mapping as the tool class, with this tool's display title on the
        /// box.
        /// </summary>
        private void ShowLangFileError(int RC, string Tip, ref bool FoundError)
        {
            string Msg = "";

            if (RC != 0)
            {
                if (RC == (int)ToolBaseFunctions.NLSError.NLS_NOT_FOUND)
                    Msg = "Key: " + Tip + " not found";
                else if (RC == (int)ToolBaseFunctions.NLSError.NLS_SUBTITUDE_ERROR)
                    Msg = "Substitute error: " + Tip;
                else if (RC == (int)ToolBaseFunctions.NLSError.NLS_VALUE_ERROR)
                    Msg = "Value error: " + Tip;

                MessageBox.Show(Msg, "CAM Modeler", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                FoundError = true;
            }
        }

        #endregion

    }
}
