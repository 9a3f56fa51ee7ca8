// Stand-in for Solid Edge's connection to Teamcenter (the PLM server is not rebuilt), backed by folders: with a
// cache folder set Solid Edge is logged on to Teamcenter, that folder is its cache (the PDM cache path) and the
// folder's name is the workspace; without one Solid Edge is not logged on. The server is a folder holding the
// datasets' files and Teamcenter.xml, which names the item types and the items with their revisions' datasets:
//   <Teamcenter>
//     <ItemType Name="SE_Part" DisplayName="Part"/>
//     <Item Id="1001" Revision="A" Name="Shaft" Type="SE_Part">
//       <Dataset File="Shaft.par" Status="Released"/> <Dataset File="Shaft.dft" Status="In Work" CheckedOutBy="jdoe"/>
//     </Item>
//   </Teamcenter>
using System;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using SolidEdgeFramework_VALRETIA;

namespace SolidEdge.StandIn
{
    public class StandInTeamcenter : SolidEdgeTCE
    {
        public StandInTeamcenter(string cacheFolder) => CacheFolder = string.IsNullOrEmpty(cacheFolder) ? null : cacheFolder;

        /// <summary>The cache folder of the logged-on session; null: not logged on.</summary>
        public string CacheFolder { get; set; }

        /// <summary>The server's folder (Teamcenter.xml and the datasets' files); null: no server.</summary>
        public string ServerFolder { get; set; }

        /// <summary>"Online", "Offline" (the server is not reached) or "Concept".</summary>
        public string SessionMode { get; set; } = "Online";

        public void GetTeamCenterMode(out bool bTeamCenterMode) => bTeamCenterMode = CacheFolder != null;

        public void GetPDMCachePath(out string CachePath) => CachePath = CacheFolder ?? "";

        /// <summary>Teamcenter.xml's root; null when the server is not reached.</summary>
        private XElement Database()
        {
            string database = ServerFolder == null ? null : Path.Combine(ServerFolder, "Teamcenter.xml");
            return CacheFolder == null || SessionMode == "Offline" || !File.Exists(database) ? null : XDocument.Load(database).Root;
        }

        /// <summary>The datasets on the server, each in its item.</summary>
        private XElement[] Datasets() => Database()?.Elements("Item").Elements("Dataset").ToArray() ?? new XElement[0];

        private static bool SameName(string file, string other) => string.Equals(Path.GetFileName(StandInDocument.LocalPath(file ?? "")),
            Path.GetFileName(StandInDocument.LocalPath(other ?? "")), StringComparison.OrdinalIgnoreCase);

        private static bool IsFile(XElement dataset, string fileName) => SameName((string)dataset.Attribute("File"), fileName);

        private string ServerFile(XElement dataset) => Path.Combine(ServerFolder, (string)dataset.Attribute("File"));

        /// <summary>Copies the dataset's file of the item revision into the cache folder.</summary>
        public void CheckOutDocumentsFromTeamCenterServer(string bstrItemId, string bstrItemRevId, bool bOnlyDownload, string bstrFileName,
            DocumentDownloadLevel eDownloadLevel)
        {
            XElement dataset = Datasets().FirstOrDefault(d => (string)d.Parent.Attribute("Id") == bstrItemId
                && (string)d.Parent.Attribute("Revision") == bstrItemRevId && IsFile(d, bstrFileName))
                ?? throw new InvalidOperationException($"Teamcenter has no file {bstrFileName} in {bstrItemId}/{bstrItemRevId}");
            File.Copy(ServerFile(dataset), Path.Combine(CacheFolder, (string)dataset.Attribute("File")), true);
        }

        public bool GetDatasetInfo(string FileName, out string ItemId, out string ItemRevId, out string ItemName, out string ItemType,
            out string Status, out string CheckedOutBy, out int ModifiedSeconds)
        {
            XElement dataset = Datasets().FirstOrDefault(d => IsFile(d, FileName));
            XElement item = dataset?.Parent;
            ItemId = (string)item?.Attribute("Id") ?? "";
            ItemRevId = (string)item?.Attribute("Revision") ?? "";
            ItemName = (string)item?.Attribute("Name") ?? "";
            ItemType = (string)item?.Attribute("Type") ?? "";
            Status = (string)dataset?.Attribute("Status") ?? "";
            CheckedOutBy = (string)dataset?.Attribute("CheckedOutBy") ?? "";
            ModifiedSeconds = dataset == null || !File.Exists(ServerFile(dataset)) ? 0
                : (int)new DateTimeOffset(File.GetLastWriteTimeUtc(ServerFile(dataset))).ToUnixTimeSeconds();
            return dataset != null;
        }

        /// <summary>The draft datasets whose drawing views name a model of that file name.</summary>
        public string[] GetWhereUsedDrafts(string ModelFileName) =>
            Datasets().Where(d => ((string)d.Attribute("File")).EndsWith(".dft", StringComparison.OrdinalIgnoreCase) && File.Exists(ServerFile(d))
                    && XDocument.Load(ServerFile(d)).Descendants("DrawingView").Any(v => SameName((string)v.Attribute("Model"), ModelFileName)))
                .Select(d => (string)d.Attribute("File")).ToArray();

        public void GetItemTypes(out string[] Keys, out string[] DisplayNames)
        {
            XElement[] types = Database()?.Elements("ItemType").ToArray() ?? new XElement[0];
            Keys = types.Select(t => (string)t.Attribute("Name")).ToArray();
            DisplayNames = types.Select(t => (string)t.Attribute("DisplayName") ?? (string)t.Attribute("Name")).ToArray();
        }
    }
}
