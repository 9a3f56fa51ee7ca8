namespace VALRETIA.SETool.CamModeler
{
  /// <summary>
  /// Container for all user tool option values.
  /// </summary>
  public static class ToolOptionValues
  {
    public enum ETypeOfCalculation
    {
      noCalc      = 0,
      maxCalc     = 1,
      meanCalc    = 2,
      minCalc     = 3,
      user        = 4
    };
    // A particular option can be an enumeration. The names are defined here.

	public enum EDimSelectOption
	{
        UserDefined                         = 0,
        SelectDimsWithClass                 = 1,
        SelectDimsWithTolerance             = 2,
        SelectDimsWithClassAndTol           = 3      
    };

    public enum EFileSuffix
    {
        Auto            = 0,
        UserDefined     = 1,
        NoSuffix        = 2
    }  

    public enum EFileType
    {
      par      = 0,
      x_t      = 1,
      jt       = 2,
      xgl      = 3,
      sat      = 4,
      model    = 5,
      catpart  = 6,
      igs      = 7,
      stp      = 8,
      stl      = 9,
      plmxml   = 10            
    }  
  };
}
