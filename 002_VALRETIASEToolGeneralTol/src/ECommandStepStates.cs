namespace VALRETIA.SETool.GeneralTol
{
    /// <summary>
    /// The steps of the command (ToolBehavior_FormAndMouse). Step 0 is the framework's idle step, which the command
    /// ends in; each SwitchState(ESWITCH_IMMEDIATE, 0) enters the step after it, the selection of a dimension.
    /// </summary>
    internal enum ECommandStepStates
    {
        EndCommand = 0,
        SelectDimension
    }
}
