namespace VALRETIA.Framework.Interfaces
{
    /// <summary>
    /// How a transfer is written: the target folder, the files (all in one, node and BOM files, nodes only), their
    /// name patterns, sections, headers, separators and encoding.
    /// </summary>
    public interface ITransferOutputOptions
    {
        /// <summary>The files of a transfer: none, all in one file, node and BOM files, node files only.</summary>
        public enum EOutputMode { NotSet, ModeNone, AllInOneFile, IndividualNodeAndBomFiles, NodeFilesOnly }

        /// <summary>The node files: the data of the open document, all nodes in one file, a file per node.</summary>
        public enum EOutputNodeMode { SaveOpenDocumentData, AllInOneFile, IndividualFiles }

        /// <summary>The BOM files: the data of the open document, one file, every assembly's BOM in one file, a file per assembly.</summary>
        public enum EOutputBomMode { SaveOpenDocumentData, OneFile, AllAssemblyBomInOneFile, IndividualFiles }

        string TargetPath { get; set; }
        bool DeleteExistingFiles { get; set; }
        EOutputMode OutputGeneralMode { get; set; }
        /// <summary>UTF-8, UTF-8-NO-BOM or CP1252.</summary>
        string OutputEncoding { get; set; }
        /// <summary>The BOMs of the subassemblies come before the BOM of their assembly.</summary>
        bool DoBOMBottomUp { get; set; }
        /// <summary>Every value of a line is followed by the separator, the last one too.</summary>
        bool DoTrailingSeparators { get; set; }

        string NodeFilePattern { get; set; }
        EOutputNodeMode OutputNodesMode { get; set; }
        string NodeSectionName { get; set; }
        bool EnableNodeHeader { get; set; }
        bool OneFieldPerLine { get; set; }
        bool EnableFieldTitles { get; set; }
        string NodeTitleSeparator { get; set; }
        string NodeFieldSeparator { get; set; }

        string BomFilePattern { get; set; }
        EOutputBomMode OutputBomMode { get; set; }
        string BomSectionName { get; set; }
        bool EnableBomHeader { get; set; }
        bool OneBomFieldPerLine { get; set; }
        bool EnableBomTitles { get; set; }
        string BomTitleSeparator { get; set; }
        string BomFieldSeparator { get; set; }
    }
}
