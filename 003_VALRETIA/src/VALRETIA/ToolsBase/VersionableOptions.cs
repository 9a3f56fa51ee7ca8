using System.ComponentModel;
using System.Xml.Serialization;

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

        public abstract void UpgradePropertiesFromPrevious(VersionableOptions prevOptions);
    }
}
