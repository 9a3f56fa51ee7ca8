/*
 * Acts as one display row for a tolerance: it passes most properties through to the ITolerance and
 * its CAM action, and formats the value and limit strings once at construction. Whether a row is
 * shown comes from the current filter and is cached in PassedTheFilter until EvaluateFilter runs
 * again. Selection and calculation choice write straight through to the CAM action, so every view
 * of the same tolerance shares them. Localized tags and option names are static and must be set by
 * InitLocalization before views are built.
 */
using VALRETIA.Framework.Text;

namespace VALRETIA.SETool.CamModeler.CAM
{
    internal class ToleranceView
    {
        #region Fields

        private ITolerance _tolElement;
        private ToolPrivateOptions _displayOptions;
        private CamWorker.EModelGenerateMode _genMode;
        private bool _isCamModel;
        private ToolOptionValues.EDimSelectOption _currentFilter;
        private string _valueDisplay;
        private string _upperDisplay;
        private string _lowerDisplay;
        /// <summary>
        /// Until InitLocalization runs, both tags are empty and the option names keep their English
        /// defaults.
        /// </summary>
        private static string TagNominal = "";
        private static string TagCAM = "";
        private string _calculationType;
        private string _calculatedValueDisplay;
        /// <summary>
        /// Indexed by the numeric value of the calculation type, so its four entries must follow
        /// that enum's order.
        /// </summary>
        internal static string[] CalculateOptions = { "none", "maximum", "mean", "minimum" };

        #endregion
        #region Init

        public ToleranceView(ITolerance toleranceElement, CamWorker.EModelGenerateMode genMode, bool isCamModel, ToolPrivateOptions displayOptions, ToolOptionValues.EDimSelectOption currentFilter)
        {
            _tolElement = toleranceElement;
            _genMode = genMode;
            _isCamModel = isCamModel;
            _displayOptions = displayOptions;
            _currentFilter = currentFilter;
            // The filter result and display strings are computed once here; later changes to the
            // tolerance show only after EvaluateFilter or a new view.
            PassedTheFilter = UseThisTolerance(_tolElement, currentFilter);
            CalculateDisplayValueStrings(genMode, isCamModel);
        }

        /// <summary>
        /// The copy recomputes its strings from the same tolerance, then takes the source's filter
        /// result. Setting IsSelected writes the same Enabled flag back to the shared CAM action.
        /// </summary>
        public ToleranceView(ToleranceView current)
            : this(current._tolElement, current._genMode, current._isCamModel, current._displayOptions, current._currentFilter)
        {
            IsSelected = current.IsSelected;
            PassedTheFilter = current.PassedTheFilter;
        }

        /// <summary>
        /// Replaces entries of the shared static array in place, so it affects every view and
        /// should run once before any view is created.
        /// </summary>
        internal static void InitLocalization(NLS ToolNls)
        {
            TagNominal = ToolNls.NLTranslate("Dialog", "TagNominal");
            TagCAM = ToolNls.NLTranslate("Dialog", "TagCam");
            CalculateOptions[0] = ToolNls.NLTranslate("Dialog", "OptionNoOperation");
            CalculateOptions[1] = ToolNls.NLTranslate("Dialog", "OptionMaximum");
            CalculateOptions[2] = ToolNls.NLTranslate("Dialog", "OptionMean");
            CalculateOptions[3] = ToolNls.NLTranslate("Dialog", "OptionMinimum");
        }

        #endregion

        #region Properties

        public string Key { get { return _tolElement.SystemName; } }
        public CamWorker.EToleranceType ElementType { get { return _tolElement.ElementType; } }
        public bool IsPMI { get { return _tolElement.IsPMI; } }
        public bool IsCamUsable { get { return _tolElement.CamAction.IsCamUsable; } }
        public bool HasCamAttribute { get { return _tolElement.CamAction.HasCamAttribute; } }
        public bool HasNominalValue { get { return _tolElement.CamAction.HasNominalValue; } }
        public SolidEdgeFrameworkSupport_VALRETIA.DimStatusConstants DimStatus { get { return _tolElement.DimStatus; } }
        public bool PassedTheFilter { get; private set; }
        // can be user-selected
        public bool IsSelected { get { return _tolElement.CamAction.Enabled; } set { _tolElement.CamAction.Enabled = value; } }
        /// <summary>
        /// Setting this goes through the CAM action's CalculationType setter; the CalculationType
        /// string property below keeps its old text until a new view is built.
        /// </summary>
        public ToolOptionValues.ETypeOfCalculation CalculationOption { get { return _tolElement.CamAction.CalculationType; } set { _tolElement.CamAction.CalculationType = value; } }

        // always
        public bool HasError { get { return _tolElement.HasError; } }
        public string ErrorMessage { get { return _tolElement.ErrorMessage; } }
        /// <summary>
        /// The element type's numeric value doubles as an image index, so symbol lists must follow
        /// that enum's order.
        /// </summary>
        public int SymbolIndex { get { return (int)_tolElement.ElementType; } }
        public string Name { get { return _tolElement.Name; } }
        public string ElementName { get { return _tolElement.ElementName; } }
        public string Value { get { return _valueDisplay; } }
        public bool HasClass { get { return _tolElement.HasClass; } }
        public bool HasTolerance { get { return _tolElement.HasTolerance; } }
        public string Class { get { return _tolElement.ToleranceClass; } }
        public string UpperTol { get { return _upperDisplay; } }
        public string LowerTol { get { return _lowerDisplay; } }
        public string CalculationType { get { return _calculationType; } }
        public string CalculatedValue { get { return _calculatedValueDisplay; } }
        public string Formula { get { return _tolElement.Formula; } }
        public string LineTag { get; private set; } = "";

        #endregion

        #region CalucalatedMembers

        /// <summary>
        /// Call this after the user changes the filter; the display strings are not recomputed.
        /// </summary>
        internal void EvaluateFilter(ToolOptionValues.EDimSelectOption currentFilter)
        {
            PassedTheFilter = UseThisTolerance(_tolElement, currentFilter);
        }

        private void CalculateDisplayValueStrings(CamWorker.EModelGenerateMode genMode, bool isCamModel)
        {
            ICamAction action = _tolElement.CamAction;
            // Angles and lengths take separate decimal counts, one for values and another for the
            // limits.
            int decimals = _tolElement.IsAngular ? _displayOptions.AngleDecimalCount : _displayOptions.LengthDecimalCount;
            int toleranceDecimals = _tolElement.IsAngular ? _displayOptions.AngleToleranceDecimalCount : _displayOptions.LengthToleranceDecimalCount;

            // While the model shows the nominal value, Value is the nominal and the CAM value
            // (MKS) is converted for the calculated column.
            if (action.HasNominalValue)
            {
                _valueDisplay = _tolElement.UnitConverter.ValueToString(_tolElement.Value, decimals, _displayOptions.ShowUnits);
                double camValue = _tolElement.UnitConverter.ValueFromMKSValue(action.CamValue);
                _calculatedValueDisplay = _tolElement.UnitConverter.ValueToString(camValue, action.DecimalsRound, _displayOptions.ShowUnits);
            }
            else
            {
                // Otherwise the model holds the CAM value, so the stored nominal (MKS) goes in the
                // value column and the current Value in the calculated column.
                double nomValue = _tolElement.UnitConverter.ValueFromMKSValue(action.NominalValue);
                _valueDisplay = _tolElement.UnitConverter.ValueToString(nomValue, decimals, _displayOptions.ShowUnits);
                _calculatedValueDisplay = _tolElement.UnitConverter.ValueToString(_tolElement.Value, action.DecimalsRound, _displayOptions.ShowUnits);
            }

            // Without class or tolerance, both limit strings stay null.
            if (HasClass || HasTolerance)
            {
                _upperDisplay = _tolElement.UnitConverter.ValueToString(_tolElement.ToleranceUpper, toleranceDecimals, false);
                _lowerDisplay = _tolElement.UnitConverter.ValueToString(_tolElement.ToleranceLower, toleranceDecimals, false);
            }

            // A tag appears only when attributes exist: TagCAM for an in-place model currently
            // holding CAM values, TagNominal for a non-CAM model in new-file mode still holding
            // nominal values.
            if (_tolElement.CamAction.HasCamAttribute)
            {
                if (genMode == CamWorker.EModelGenerateMode.GenerateInPlace && !_tolElement.CamAction.HasNominalValue)
                    LineTag = TagCAM;
                if (genMode == CamWorker.EModelGenerateMode.GenerateNewModelFile && !isCamModel && _tolElement.CamAction.HasNominalValue)
                    LineTag = TagNominal;
            }

            _calculationType = CalculateOptions[(int)CalculationOption];
        }

        /// <summary>
        /// Unusable tolerances never pass. Usable ones pass on class, tolerance, either, or, for
        /// UserDefined, any calculation type other than noCalc.
        /// </summary>
        private bool UseThisTolerance(ITolerance dimTol, ToolOptionValues.EDimSelectOption CurrentFilter)
        {
            bool useThis = false;

            if (dimTol.CamAction.IsCamUsable)
            {
                switch (CurrentFilter)
                {
                    case ToolOptionValues.EDimSelectOption.SelectDimsWithClass:
                        useThis = dimTol.HasClass;
                        break;
                    case ToolOptionValues.EDimSelectOption.SelectDimsWithTolerance:
                        useThis = dimTol.HasTolerance;
                        break;
                    case ToolOptionValues.EDimSelectOption.SelectDimsWithClassAndTol:
                        useThis = dimTol.HasTolerance || dimTol.HasClass;
                        break;
                    case ToolOptionValues.EDimSelectOption.UserDefined:
                        useThis = dimTol.CamAction.CalculationType != ToolOptionValues.ETypeOfCalculation.noCalc;
                        break;
                    // Any other filter value leaves useThis false, hiding the row.
                    default:
                        break;
                }
                return useThis;
            }
            return useThis;
        }

        #endregion
    }
}
