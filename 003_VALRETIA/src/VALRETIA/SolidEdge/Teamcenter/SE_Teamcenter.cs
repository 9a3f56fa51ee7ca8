using System.IO;

namespace VALRETIA.SolidEdge.Teamcenter
{
    /// <summary>The state of Solid Edge's connection to Teamcenter (Application.SolidEdgeTCE).</summary>
    public static class SE_Teamcenter
    {
        /// <summary>Ordered: a state with a Teamcenter workspace is at least Loggedon.</summary>
        public enum ETCMode
        {
            NotLoggedOn,
            Loggedon
        }

        /// <summary>The workspace of the last state read: the name of the Teamcenter cache folder; "" when not logged on.</summary>
        public static string WorkspaceName { get; private set; } = "";

        public static ETCMode GetTCState(SolidEdgeFramework_VALRETIA.Application application)
        {
            WorkspaceName = "";
            if (!(application?.SolidEdgeTCE is SolidEdgeFramework_VALRETIA.SolidEdgeTCE tce)) return ETCMode.NotLoggedOn;
            tce.GetTeamCenterMode(out bool loggedOn);
            if (!loggedOn) return ETCMode.NotLoggedOn;
            tce.GetPDMCachePath(out string cachePath);
            WorkspaceName = Path.GetFileName((cachePath ?? "").TrimEnd('\\', '/'));
            return ETCMode.Loggedon;
        }
    }
}
