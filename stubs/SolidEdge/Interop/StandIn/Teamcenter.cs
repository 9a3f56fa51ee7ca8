// Stand-in for Solid Edge's connection to Teamcenter (the PLM server is not rebuilt), backed by a folder: with a
// cache folder set Solid Edge is logged on to Teamcenter, that folder is its cache (the PDM cache path) and the
// folder's name is the workspace; without one Solid Edge is not logged on.
using SolidEdgeFramework_VALRETIA;

namespace SolidEdge.StandIn
{
    public class StandInTeamcenter : SolidEdgeTCE
    {
        public StandInTeamcenter(string cacheFolder) => CacheFolder = string.IsNullOrEmpty(cacheFolder) ? null : cacheFolder;

        /// <summary>The cache folder of the logged-on session; null: not logged on.</summary>
        public string CacheFolder { get; set; }

        public void GetTeamCenterMode(out bool bTeamCenterMode) => bTeamCenterMode = CacheFolder != null;

        public void GetPDMCachePath(out string CachePath) => CachePath = CacheFolder ?? "";
    }
}
