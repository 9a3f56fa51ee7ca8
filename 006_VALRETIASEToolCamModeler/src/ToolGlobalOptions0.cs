/*
 * Version-0 option set of the tool, serialized under the root ToolProperties0. It holds no
 * settings of its own and only sets PreferenceVersion to 0.
 */
using System.Xml.Serialization;
using System.Xml.Schema;

using VALRETIA.ToolsBase;

namespace VALRETIA.SETool.CamModeler
{
    /// <summary>
    /// This class implements xml serializable options for the CAM Modeler Tool.
    /// </summary>
    [XmlRoot("ToolProperties0")]
    public class ToolGlobalOptions0 : VersionableOptions
    {
        #region Initialization
        public ToolGlobalOptions0()
        {
            PreferenceVersion = 0;
        }

        public ToolGlobalOptions0(ToolGlobalOptions0 prevOptions)
            : this()
        {
            PreviousOptionsTemplate = prevOptions;
        }
        #endregion

        /// <summary>
        /// Does nothing, because version 0 has no values to carry over.
        /// </summary>
        public override void UpgradePropertiesFromPrevious(VersionableOptions prevOptions)
        {
        }
    }
}
