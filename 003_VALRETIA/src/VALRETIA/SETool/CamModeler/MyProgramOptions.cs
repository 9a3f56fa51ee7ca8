/*
 * Bundles the three CAM Modeler options blocks (global, private and model) behind read-only
 * properties. The constructor that takes a path and a tool name loads each block through the base
 * class's ReadOptions. The constructor that takes a message writer only builds defaults and
 * reports on the private preferences file.
 */
using System.Linq;
using System.IO;

using VALRETIA.AssemblyData;
using VALRETIA.ToolsBase;
using VALRETIA.Framework.Text;
using VALRETIA.SETool.Common;

namespace VALRETIA.SETool.CamModeler
{
    class MyProgramOptions : ToolOptions
    {
        private MyProgramOptions()
        {
        }
        /// <summary>
        /// Whether or not toolName.xml exists in globalsPath, the three blocks stay at the defaults
        /// created here; the file's existence only changes which messages are shown.
        /// </summary>
        public MyProgramOptions(string globalsPath, string toolName, Messages messageWriter)
        {
            _myMesg = messageWriter;
            _globalOptions = new ToolGlobalOptions1();
            _privateConfig = new ToolPrivateOptions();
            _modelConfig = new ModelOptions();

            // private Settings 
            string _optionsFilePrivate = Path.Combine(globalsPath, toolName + ".xml");

            // fetch _privateConfig from file
            if (File.Exists(_optionsFilePrivate))
            {
                messageWriter.Show("Use preferences from " + _optionsFilePrivate);
                messageWriter.Show("Not Implemented, use default preferences", Messages.ESeverity.Warning);
            }
            else
            {
                messageWriter.Show("File " + _optionsFilePrivate + " not found.");
                messageWriter.Show("Use default preferences.");
            }
            return;
        }

        /// <summary>The CAM Modeler tool's options: the global block from the global preferences, the private and
        /// model blocks from the user's, each left at its defaults where the file does not hold it.</summary>
        public MyProgramOptions(string globalPath, string toolName)
            : base(globalPath, toolName)
        {
            _globalOptions = ReadOptions(GlobalPrefsFilename, new ToolGlobalOptions1());
            _privateConfig = ReadOptions(PrivatePrefsFilename, new ToolPrivateOptions());
            // Read from the same file as the private block, but into a different options type.
            _modelConfig = ReadOptions(PrivatePrefsFilename, new ModelOptions());
        }

        /// <summary>
        /// Returns the held instance, not a copy, so changes made through it persist in this object
        /// and in the other holders of the same reference.
        /// </summary>
        internal ModelOptions ModelConfig
        {
            get { return _modelConfig; }
        }

        internal ToolGlobalOptions1 GlobalConfig
        {
            get { return _globalOptions; }
        }

        internal ToolPrivateOptions PrivateConfig
        {
            get { return _privateConfig; }
        }

        private Messages _myMesg;
        private ModelOptions _modelConfig;
        private ToolGlobalOptions1 _globalOptions;
        private ToolPrivateOptions _privateConfig;
    }
}
