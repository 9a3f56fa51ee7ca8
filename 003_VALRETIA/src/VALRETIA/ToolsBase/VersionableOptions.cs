using System.ComponentModel;
using System.Xml.Serialization;
using VALRETIA.Framework.Config;

namespace VALRETIA.ToolsBase
{
    /// <summary>A block of options with a version, upgraded from the block of the previous version.</summary>
    public abstract class VersionableOptions
    {
        /// <summary>The version of this block's class.</summary>
        [Browsable(false), XmlIgnore]
        public int PreferenceVersion { get; set; }

        /// <summary>The block of the previous version the upgrade starts from.</summary>
        [Browsable(false), XmlIgnore]
        public VersionableOptions PreviousOptionsTemplate { get; set; }

        /// <summary>The version the block was stored with.</summary>
        [Browsable(false)]
        public int FilePrefsVersion { get; set; }

        /// <summary>The version of this block's class, which the file's version (FilePrefsVersion) is compared with.</summary>
        [Browsable(false)]
        public int ToolPrefsVersion => PreferenceVersion;

        /// <summary>Takes the values of the previous version's block; a block without one keeps its own.</summary>
        public virtual void UpgradePropertiesFromPrevious(VersionableOptions prevOptions)
        {
        }

        /// <summary>
        /// Brings the block from the version the file holds (fromVersion) to this class's: the previous versions' blocks are
        /// read from the global file and upgraded first, then this block takes their values.
        /// </summary>
        public void Upgrade(int fromVersion, ProgramOptions options)
        {
            VersionableOptions previous = PreviousOptionsTemplate;
            if (previous != null && previous.PreferenceVersion >= fromVersion)
            {
                options?.ReadGlobalBlock(previous);
                previous.Upgrade(fromVersion, options);
                UpgradePropertiesFromPrevious(previous);
            }
            FilePrefsVersion = PreferenceVersion;
        }
    }
}
