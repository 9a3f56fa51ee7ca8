using VALRETIA.CAD.GeneralTolerances;
using VALRETIA.Framework.Text;
using VALRETIA.SolidEdge;
using VALRETIA.ToolsBase;
using SolidEdgeAssembly_VALRETIA;
using SolidEdgeDraft_VALRETIA;
using SolidEdgeFramework_VALRETIA;
using SolidEdgePart_VALRETIA;
using System.IO;
using System.Reflection;
using System.Windows.Forms;


namespace VALRETIA.SETool.GeneralTol
{
    public class VALRETIAToolInfo : global::VALRETIATool.VALRETIAToolInterfaces2.IPBUToolInfo
    {
        private string _ToolDescription = ToolBase.MY_DESC;
        private static string _ToolName = ToolBase.MY_NAME;

        private NLS _NLS = null;
        private string _culture;

        /// <summary>
        /// get current language of tool
        /// if not set: set English as tool language
        /// </summary>
        public string GetLanguage()
        {
            if (_NLS == null)
            {
                _NLS = new NLS();
                _culture = SetMyLanguage(ToolBase.MY_TOOL_DEFAULT_LANGUAGE);
            }
            return _culture;
        }

        /// <summary>
        /// sets tool language and gets all NLstrings 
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
            return ToolBase.MY_SHORT_NAME;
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
            return ToolBase.MY_TOOL_UID;
        }

        public int GetToolSEVersion()
        {
            return ToolBase.MY_SE_VERSION;
        }


        /// <summary>
        /// set the display language of the tool, falls back to the default language
        /// also gets and sets the tool's name and description
        /// </summary>
        /// <param name="Culture">chosen language. Can be empty !</param>
        /// <returns>setup language after selection (may be the culture)</returns>
        private string SetMyLanguage(string Culture)
        {
            int sr = 0;
            string Lan = "";

            _NLS.LangFilePath = "";
            _NLS.AppName = ToolBase.MY_SHORT_NAME;

            // tool path
            string currentpath = Path.GetDirectoryName(Assembly.GetExecutingAssembly().GetModules()[0].FullyQualifiedName);
            // get language file
            _NLS.LangFilePath = ToolBaseFunctions.GetLanguageSource(currentpath);
            // set the tool's interface language by chosen language
            _NLS.Language = Culture;
            Lan = _NLS.Language;
            if (_NLS.LastError != "")  // no file or no access: take default settings
            {
                MessageBox.Show("Language file error: " + _NLS.LastError, ToolBase.MY_NAME, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                if (Culture != ToolBase.MY_TOOL_DEFAULT_LANGUAGE)
                {
                    _NLS.Language = ToolBase.MY_TOOL_DEFAULT_LANGUAGE;
                    if (_NLS.LastError != "")  // no file or no access: take default settings
                    {
                        MessageBox.Show("Language file error: " + _NLS.LastError, ToolBase.MY_NAME, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                        Lan = "";
                    }
                    else
                    {
                        Lan = ToolBase.MY_TOOL_DEFAULT_LANGUAGE;
                    }
                }
            }

            /* now load the different strings */
            // use translated names with fallback to default
            _ToolName = _NLS.GetNLString("VALRETIATool.ToolName", ref sr);
            if (sr > 0)
            {
                _ToolName = ToolBase.MY_NAME;
            }
            
            _ToolDescription = _NLS.GetNLString("VALRETIATool.ToolDesc", ref sr);
            if (sr > 0)
            {
                _ToolDescription = ToolBase.MY_DESC;
            }

            return Lan;
        }

        private void ShowLangFileError(int RC, string Tip, ref bool FoundError)
        {
            string sError = "";
            if (RC != 0)
            {
                if (RC == (int)ToolBaseFunctions.NLSError.NLS_NOT_FOUND)
                    sError = "Key: " + Tip + " not found";
                else if (RC == (int)ToolBaseFunctions.NLSError.NLS_SUBTITUDE_ERROR)
                    sError = "Substitute error: " + Tip;
                else if (RC == (int)ToolBaseFunctions.NLSError.NLS_VALUE_ERROR)
                    sError = "Value error: " + Tip;
                MessageBox.Show(sError, ToolBase.MY_NAME, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                FoundError = true;
            }
        }
    }
}
