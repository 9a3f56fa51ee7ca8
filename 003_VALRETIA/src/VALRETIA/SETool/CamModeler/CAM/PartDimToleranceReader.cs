/*
 * Collects dimension tolerances from a Solid Edge document's variables. It queries the variables
 * by dimension type, wraps each item that is a Dimension in a DimTolerance, and adds that object
 * under its SystemName both to this reader's own Tolerances and to the caller's accumulated
 * dictionary, which it then returns.
 */
using VALRETIA.SETool.Common;
using System;
using System.Collections.Generic;

namespace VALRETIA.SETool.CamModeler.CAM
{
    internal class PartDimToleranceReader : IToleranceReader
    {
        private log4net.ILog _logger;
        private ModelOptions _modelOptions;

        public PartDimToleranceReader(ModelOptions modelOptions)
        {
            _modelOptions = modelOptions;
            Tolerances = new Dictionary<string, ITolerance>();
        }

        public Dictionary<string, ITolerance> Tolerances { get; }

        public Dictionary<string, ITolerance> ReadTolerances(Dictionary<string, ITolerance> tolerancesIn, SolidEdgeFramework_VALRETIA.SolidEdgeDocument seDocument, Messages userMessages)
        {
            _logger = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType);
            
            Dictionary<string, ITolerance> allTolerances = tolerancesIn;
            SolidEdgeFramework_VALRETIA.Variables variables = null;
            SolidEdgeFramework_VALRETIA.VariableList variableList = null;
            // Path of the classes file, taken from the application's global parameters; if reading
            // it fails, the initial value is kept and passed on.
            var seClassesFn = "";
            try
            {
                object globalParameter = null;
                seDocument.Application.GetGlobalParameter(SolidEdgeFramework_VALRETIA.ApplicationGlobalConstants.igSEClassesFile, ref globalParameter);
                seClassesFn = globalParameter.ToString();
            }
            catch { }


            try
            {
                variables = (SolidEdgeFramework_VALRETIA.Variables)seDocument.Variables;
                // The type filter passed to Query depends on whether synchronous dimensions are to
                // be processed.
                if (_modelOptions.ProcessSynchDimensions)
                {
                    variableList = (SolidEdgeFramework_VALRETIA.VariableList)variables.Query("*", null, 5, false);
                }
                else
                {
                    variableList = (SolidEdgeFramework_VALRETIA.VariableList)variables.Query("*", null, SolidEdgeConstants_VALRETIA.VariableVarType.SeVariableVarTypeDimension, false);
                }

                if (variableList.Count > 0)
                {
                    // Static settings used by the dimension info classes; they are set before any
                    // DimTolerance is built and stay set afterwards.
                    VALRETIA.SolidEdge.Basic.SEDimToleranceInfo.SEClassesFile = seClassesFn;
                    VALRETIA.SolidEdge.Basic.SEDimToleranceInfo.ProcessUnitTolerances = true;
                    VALRETIA.SolidEdge.Basic.SEDimInfo.ShowTrailingZeros = true;
                    SolidEdgeFrameworkSupport_VALRETIA.Dimension seDim;
                    // Variable list items are 1-based.
                    for (int iDimVar = 1; iDimVar <= variableList.Count; iDimVar++)
                    {
                        try
                        {
                            // Items that are not Dimensions are skipped. Any exception for one
                            // item, including a duplicate SystemName in either Add, is swallowed
                            // so the rest are still read; if only the second Add fails, the entry
                            // remains in Tolerances alone.
                            seDim = variableList.Item(iDimVar) as SolidEdgeFrameworkSupport_VALRETIA.Dimension;
                            if (seDim != null)
                            {
                                DimTolerance dim = new DimTolerance(seDim, _modelOptions, userMessages);
                                _logger.DebugFormat("Dim {0}", dim);
                                // The COM reference is released once the DimTolerance has been
                                // built and logged.
                                VALRETIA.ToolsBase.ToolBaseFunctions.ReleaseCOM(seDim);
                                //---add to list
                                Tolerances.Add(dim.SystemName, dim);
                                allTolerances.Add(dim.SystemName, dim);
                            }
                        }
                        catch { }
                    }
                }
            }
            catch (Exception)
            {
                throw;
            }
            return allTolerances;
        }
    }
}
