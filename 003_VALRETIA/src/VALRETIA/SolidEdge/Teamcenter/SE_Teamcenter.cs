using System.Collections.Generic;
using System.IO;

namespace VALRETIA.SolidEdge.Teamcenter
{
    /// <summary>The state of Solid Edge's connection to Teamcenter (Application.SolidEdgeTCE).</summary>
    public static class SE_Teamcenter
    {
        /// <summary>Ordered: an error state is below NotLoggedOn, a state with a Teamcenter workspace is at least LoggedIn.</summary>
        public enum ETCMode
        {
            /// <summary>Offline, and the cache folder is missing.</summary>
            Offline_Error = -1,
            NotLoggedOn = 0,
            /// <summary>Teamcenter mode, the server not reached: the cache alone.</summary>
            Offline = 1,
            LoggedIn = 2,
            /// <summary>Logged in, in concept mode.</summary>
            Concept = 3
        }

        /// <summary>The workspace of the last state read: the name of the Teamcenter cache folder; "" when not logged on.</summary>
        public static string WorkspaceName { get; private set; } = "";

        /// <summary>The Teamcenter cache folder of the last state read; "" when not logged on.</summary>
        public static string CachePath { get; private set; } = "";

        /// <summary>The main version of the Solid Edge the queries go to.</summary>
        public static int SEVersion { get; set; }

        public static ETCMode GetTCState(SolidEdgeFramework_VALRETIA.Application application)
        {
            WorkspaceName = "";
            CachePath = "";
            if (!(application?.SolidEdgeTCE is SolidEdgeFramework_VALRETIA.SolidEdgeTCE tce)) return ETCMode.NotLoggedOn;
            tce.GetTeamCenterMode(out bool loggedOn);
            if (!loggedOn) return ETCMode.NotLoggedOn;
            tce.GetPDMCachePath(out string cachePath);
            CachePath = cachePath ?? "";
            WorkspaceName = Path.GetFileName(CachePath.TrimEnd('\\', '/'));
            switch (tce.SessionMode)
            {
                case "Offline": return Directory.Exists(CachePath.Replace('\\', Path.DirectorySeparatorChar)) ? ETCMode.Offline : ETCMode.Offline_Error;
                case "Concept": return ETCMode.Concept;
                default: return ETCMode.LoggedIn;
            }
        }

        /// <summary>The Teamcenter item types: key (the type's name) and the name shown for it; empty without Teamcenter.</summary>
        public static Dictionary<string, string> GetTCTypeDictionary(SolidEdgeFramework_VALRETIA.SolidEdgeTCE tce)
        {
            var types = new Dictionary<string, string>();
            if (tce == null) return types;
            tce.GetItemTypes(out string[] keys, out string[] displayNames);
            for (int i = 0; i < (keys?.Length ?? 0); i++) types[keys[i]] = displayNames[i];
            return types;
        }
    }
}
