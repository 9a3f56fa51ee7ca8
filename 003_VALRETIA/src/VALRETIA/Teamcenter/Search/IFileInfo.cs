namespace VALRETIA.Teamcenter.Search
{
    /// <summary>A file as data management knows it: its names, its dataset and its check-out state.</summary>
    public interface IFileInfo
    {
        /// <summary>The file name without its extension.</summary>
        string Name { get; }
        string FullFileName { get; }
        string FileName { get; }
        string Extension { get; }
        /// <summary>Identifies the file among the others of a search.</summary>
        string Key { get; }
        bool FileExists { get; }
        string DatasetName { get; set; }
        /// <summary>The release status shown.</summary>
        string Status { get; set; }
        string CheckedOutByUser { get; set; }
        /// <summary>Checked out by this user.</summary>
        bool IsCheckedOut { get; set; }
        /// <summary>Checked out by another user.</summary>
        bool IsCheckedOutOther { get; set; }
    }
}
