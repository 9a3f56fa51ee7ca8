namespace VALRETIA.Framework.Interfaces
{
    /// <summary>
    /// The writing side of a transfer, in this order: InitOutput prepares the files, WriteNodes and WriteBom write
    /// them, FinalizeOuput gives them their final names. Each returns false on failure, ErrText tells why.
    /// </summary>
    public interface ITransferOutputFormatter
    {
        bool InitOutput(ITransferOutputOptions outOptions, ITransferInputParser inParser);
        bool WriteNodes(ITransferOptions transOptions, ITransferInputParser inParser);
        bool WriteBom(ITransferOptions transOptions, ITransferInputParser inParser);
        bool FinalizeOuput();
        string ErrText { get; set; }
    }
}
