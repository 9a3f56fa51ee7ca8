/*
 * Holds two on/off switches for hole tolerance handling, grouped under one category for a property
 * grid, with upgrade from earlier saved options handled through the base options class.
 */
using System.ComponentModel;

using VALRETIA.ToolsBase;
using System.Windows.Forms.Design;
using VALRETIA.SolidEdge;

namespace VALRETIA.SETool.CamModeler
{
  public class ToolFeatureToggles : VersionableOptions
  {
    internal const string CAT_CAM = "FeatureToggles";

    /// <summary>
    /// Both switches start on for every new instance.
    /// </summary>
    public ToolFeatureToggles()
    {
      EnableHoleTolerances = true;
      EnableDiameterHoleClassesOnly = true;

    }

    [Category(CAT_CAM)]
    [DisplayName("EnableHoleTolerances")]
    [DefaultValue(false)]
    public bool EnableHoleTolerances { get; set; }

    [Category(CAT_CAM)]
    [Description("If false, all hole tolerances are used. If true, then only diameter tolerances are used.")]
    [DisplayName("EnableDiameterHoleClassesOnly")]
    [DefaultValue(false)]
    public bool EnableDiameterHoleClassesOnly { get; set; }


    /// <summary>
    /// Reads nothing from prevOptions; it only sets FilePrefsVersion to 0.
    /// </summary>
    public override void UpgradePropertiesFromPrevious(VersionableOptions prevOptions)
    {
      FilePrefsVersion = 0;
    }

  }
}
