/*
 * Turns one tolerance into CAM values. The constructor copies the tolerance's identity and nominal
 * value, then assigns CalculationType = noCalc, which runs UpdateCamAction. UpdateCamAction picks
 * the angular or the linear rounding decimals from ModelOptions and passes them to
 * CalculateCamValues. That method records the calculation type and decimals, fills CamValue from
 * CalcValue (or directly from MKSValue when HasNominalValue is false), then derives
 * CamRoundedValue through the tolerance's UnitConverter. Derived classes supply the
 * document-facing steps through the abstract methods.
 */
using log4net;
using SolidEdgeFramework_VALRETIA;

namespace VALRETIA.SETool.CamModeler.CAM
{
    internal abstract class CamAction : ICamAction
    {
        ILog _logger;

        protected ITolerance ParentTolerance;
        protected ModelOptions ModelOptions;
        protected VALRETIA.SETool.Common.Messages UserMessages;

        protected int _orderNumber;
        protected ToolOptionValues.ETypeOfCalculation _calculationType;
        protected bool _hasNominalValue;
        protected bool _enabled;
        protected double _nominalValue;
        protected int _decimalsRound;

        /// <summary>
        /// Copies key, names and Value from the tolerance and marks a nominal value as present. The
        /// final CalculationType assignment performs a first calculation, so CamValue and
        /// CamRoundedValue are filled as soon as construction ends. With the base UpdateCamAction,
        /// that calculation also replaces the nominal taken from Value with the tolerance's
        /// MKSValue.
        /// </summary>
        public CamAction(ITolerance tolerance, ModelOptions modelOptions, VALRETIA.SETool.Common.Messages userMessages)
        {
            _logger = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType);

            ParentTolerance = tolerance;
            ModelOptions = modelOptions;
            UserMessages = userMessages;

            Key = tolerance.SystemName;
            Name = tolerance.Name;
            ElementName = tolerance.ElementName;
            ElementSystemName = tolerance.ElementSystemName;
            _nominalValue = tolerance.Value;
            _hasNominalValue = true;

            CamGenerateMode = modelOptions.GenerateMode;
            CalculationType = ToolOptionValues.ETypeOfCalculation.noCalc;
        }

        public string Key { get; protected set; }

        public string Name { get; protected set; }

        public string ElementName { get; protected set; }

        public string ElementSystemName { get; protected set; }

        public int OrderNumber
        {
            get
            {
                return _orderNumber;
            }
            set
            {
                _orderNumber = value;
            }
        }

        public bool IsCamUsable { get; protected set; }

        public CamWorker.EModelGenerateMode CamGenerateMode { get; protected set; }


        /// <summary>
        /// The getter returns the type stored by the last calculation. The setter does not store
        /// the value itself; it recalculates through UpdateCamAction, which records the type in
        /// _calculationType.
        /// </summary>
        public virtual ToolOptionValues.ETypeOfCalculation CalculationType 
        {
            get
            {
                return _calculationType;
            }
            set
            {
                UpdateCamAction(value, ModelOptions);
            }
        }

        public bool HasCamAttribute { get; protected set; }

        public bool HasNominalValue
        {
            get
            {
                return _hasNominalValue;
            }
        }

        public bool Enabled
        {
            get
            {
                return _enabled;
            }
            // Writes are silently ignored while IsCamUsable is false, so Enabled stays at its
            // previous value (false unless a derived class set it).
            set
            {
                if (IsCamUsable)
                {
                    _enabled = value;
                }
            }
        }

        public double NominalValue 
        {
            get
            {
                return _nominalValue;
            } 
        }

        public double CamValue { get; protected set; }

        public double CamRoundedValue { get; protected set; }

        public int DecimalsRound 
        {
            get
            {
                return _decimalsRound;
            }
        }

        public abstract void UpdateValues(ModelOptions modOptions);
        public abstract bool PrepareCamElement(SolidEdgeDocument seDoc);
        public abstract bool SetCamInfos(SolidEdgeDocument seDoc);
        public abstract bool ClearCamInfos(SolidEdgeDocument seDoc);
        public abstract bool ChangeValue(SolidEdgeDocument seDoc, bool useCamValue, bool removeTolerances, bool forceDriving);

        /// <summary>
        /// Chooses rounding decimals by IsAngular (RoundAngToDecimals or RoundLinToDecimals). It
        /// passes useSavedNominal = !HasNominalValue, so only a tolerance without a nominal value
        /// skips the calculation and uses MKSValue unchanged.
        /// </summary>
        protected virtual void UpdateCamAction(ToolOptionValues.ETypeOfCalculation CalcType, ModelOptions MOptions)
        {
            if (HasNominalValue)
            {
                if (ParentTolerance.IsAngular)
                {
                    CalculateCamValues(ParentTolerance, CalcType, MOptions.RoundAngToDecimals, false);
                    return;
                }
                CalculateCamValues(ParentTolerance, CalcType, MOptions.RoundLinToDecimals, false);
                return;
            }
            if (ParentTolerance.IsAngular)
            {
                CalculateCamValues(ParentTolerance, CalcType, MOptions.RoundAngToDecimals, true);
                return;
            }

            CalculateCamValues(ParentTolerance, CalcType, MOptions.RoundLinToDecimals, true);
        }

        private void CalculateCamValues(ITolerance dimInfo,
                                        ToolOptionValues.ETypeOfCalculation calculationOption,
                                        int valueDecimals,
                                        bool useSavedNominal)
        {
            // Stored before any branch, so CalculationType and DecimalsRound reflect this call
            // even on the useSavedNominal path.
            _calculationType = calculationOption;
            CamValue = 0;
            _decimalsRound = valueDecimals;

            if (useSavedNominal)
            {
                CamValue = dimInfo.MKSValue;
                CamRoundedValue = dimInfo.UnitConverter.ToRoundedMKSValue(CamValue, DecimalsRound);
                return;
            }

            // Refreshes the nominal to the MKS form on every recalculation.
            _nominalValue = dimInfo.MKSValue;

            CamValue = CalcValue(dimInfo, calculationOption);
            CamRoundedValue = dimInfo.UnitConverter.ToRoundedMKSValue(CamValue, DecimalsRound);
        }

        /// <summary>
        /// Builds the target value from Value plus the tolerance limits, each converted to MKS
        /// afterwards. Example with Value 10, ToleranceUpper 0.2 and ToleranceLower -0.1: maxCalc
        /// gives 10.2, meanCalc gives 10 + (0.2 + -0.1)/2 = 10.05, minCalc gives 9.9, each then
        /// converted by MKSValueFromValue. ToleranceLower is added as stored.
        /// </summary>
        private double CalcValue(ITolerance dimInfo,
                                 ToolOptionValues.ETypeOfCalculation calcuationOption)
        {
            double result = 0.0;

            switch (calcuationOption)
            {
                case ToolOptionValues.ETypeOfCalculation.maxCalc:
                    result = dimInfo.UnitConverter.MKSValueFromValue(dimInfo.Value + dimInfo.ToleranceUpper);
                    break;
                case ToolOptionValues.ETypeOfCalculation.meanCalc:
                    result = dimInfo.UnitConverter.MKSValueFromValue(dimInfo.Value + (dimInfo.ToleranceUpper + dimInfo.ToleranceLower) / 2);
                    break;
                case ToolOptionValues.ETypeOfCalculation.minCalc:
                    result = dimInfo.UnitConverter.MKSValueFromValue(dimInfo.Value + dimInfo.ToleranceLower);
                    break;
                // Yields 0.0, and any value not listed in the switch does too.
                case ToolOptionValues.ETypeOfCalculation.user:
                    break;
                case ToolOptionValues.ETypeOfCalculation.noCalc:
                    result = dimInfo.MKSValue;
                    break;
            }

            return result;
        }
    }
}
