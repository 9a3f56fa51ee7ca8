using System.Collections.Generic;
using System.Globalization;

namespace VALRETIA.Framework.Interfaces
{
    /// <summary>
    /// The reading side of a transfer: ReadInputItems finds the elements below the top element, then the values of
    /// each element's fields and of the lines of each assembly's structure are read. ErrText tells what failed.
    /// </summary>
    public interface ITransferInputParser
    {
        ITransferOptions TConfig { get; }
        ITransferOptions.TransferElement TopElement { get; set; }
        /// <summary>Every element of the transfer, one per identifier.</summary>
        List<ITransferOptions.TransferElement> ElementList { get; set; }
        /// <summary>The assemblies whose structure is written, each once.</summary>
        List<ITransferOptions.TransferElement> UniqueAsmElementList { get; set; }
        int NodeCount { get; set; }
        int BomLevelMax { get; set; }
        CultureInfo FormatProvider { get; set; }
        string ErrText { get; set; }

        bool ReadInputItems();
        /// <summary>The values of the element's fields, in the order of ElementFields.</summary>
        List<ITransferOptions.TransferFieldData> ReadInputNodeValuesForItem(ITransferOptions.TransferElement Item);
        /// <summary>A line per child of the assembly, each with the values of the StructureFields.</summary>
        List<List<ITransferOptions.TransferFieldData>> ReadInputBomValuesForItem(ITransferOptions.TransferElement Item);
        /// <summary>The line of the top assembly itself, under an empty parent.</summary>
        List<List<ITransferOptions.TransferFieldData>> ReadInputBomValuesForTopElement(ITransferOptions.TransferElement TopElement);
    }
}
