/*
 * Base for every tolerance kind, holding the display and MKS values, units, class and limits, CAM
 * action and error state that list views and queries read through ITolerance. Subclasses fill the
 * protected setters in their constructors and then call ValidateDim to turn status and limit
 * problems into one error message. UpdateValue is how a CAM action pushes a new MKS value back
 * into the display value.
 */
using System;
using VALRETIA.SolidEdge.Basic;
using VALRETIA.SETool.CamModeler.Converter;

namespace VALRETIA.SETool.CamModeler.CAM
{
    internal abstract class Tolerance : ITolerance
    {
        public string Name { get; protected set; }
        public string SystemName { get; protected set; }
        public string ElementName { get; protected set; }
        public string ElementSystemName { get; protected set; }
        public double Value { get; protected set; }
        public double MKSValue { get; protected set; }
        public bool IsAngular { get; protected set; }
        /// <summary>
        /// Defaults to normal, so subclasses that never read a dimension status pass the status
        /// check.
        /// </summary>
        public SolidEdgeFrameworkSupport_VALRETIA.DimStatusConstants DimStatus { get; protected set; } = SolidEdgeFrameworkSupport_VALRETIA.DimStatusConstants.igDimNormal;
        public int UnitType { get; protected set; }
        public int DimUnit { get; protected set; }
        public IUnitValueConverter UnitConverter { get { return _unitConverter; } protected set { _unitConverter = value; } }
        public ICamAction CamAction { get { return _camAction; } protected set { _camAction = value; } }
        public bool HasTolerance { get; protected set; }
        public bool HasClass { get; protected set; }
        public bool IsPMI { get; protected set; }
        public bool IsDriving { get; protected set; }
        public string ToleranceClass { get; protected set; }
        public double ToleranceUpper { get; protected set; }
        public double ToleranceLower { get; protected set; }
        /// <summary>
        /// The setter changes only the message; _hasError stays set, so assigning "" does not clear
        /// an error raised through the flag.
        /// </summary>
        public string ErrorMessage { get { return _errorMessage; } set { _errorMessage = value; } }
        public virtual bool HasError { get { return _errorMessage != "" || _hasError; } }
        public virtual string Formula { get; protected set; } = "";

        /// <summary>
        /// A scalar converter is the default until a subclass assigns a unit converter.
        /// </summary>
        protected IUnitValueConverter _unitConverter = new ScalarConverter();    // no conversion
        protected ICamAction _camAction;

        protected string _errorMessage = "";
        protected bool _hasError = false;

        public virtual CamWorker.EToleranceType ElementType { get; } = CamWorker.EToleranceType.Unknown;

        protected Tolerance()
        {
        }

        /// <summary>
        /// Expects an MKS value; the displayed Value is derived from it, and MKSValue is not
        /// changed.
        /// </summary>
        public virtual void UpdateValue(double newValue)
        {
            Value = UnitConverter.ValueFromMKSValue(newValue);
        }

        public override string ToString()
        {
            // Example: Value 12.5, class "H7", upper 0.018 and lower 0 give " = 12.50
            // (H7|0.018|0)".
            string valueStr = String.Format(" = {0:0.00} ({1}|{2}|{3})", Value, ToleranceClass, ToleranceUpper, ToleranceLower);
            string unitStr = String.Format("T{0} UOM={1}({2})", UnitType, DimUnit, UnitConverter.UnitSymbol);
            // Flags are one letter each: U/u usable, A/_ attribute present, E/_ enabled. CamAction
            // must be non-null here.
            string usable = CamAction.IsCamUsable ? "U" : "u";
            string isCam = CamAction.HasCamAttribute ? "A" : "_";
            string enable = CamAction.Enabled ? "E" : "_";
            string errMsg = HasError ? ", Error: " + ErrorMessage : "";

            return String.Format("[{0}]{1} ({2},{3}{4}{5},{6}){7}{8}[{9}]", CamAction.OrderNumber, Name, 
                ElementType, usable, isCam, enable, CamAction.CalculationType, errMsg, valueStr, unitStr);
        }

        protected void ValidateDim(SEDimToleranceInfo dimToleranceInfo, SolidEdgeFrameworkSupport_VALRETIA.DimStatusConstants dimStatus, ModelOptions modOptions)
        {
            // Any status other than normal, information or generated limits counts as an error, as
            // does a DimError reported by the info.
            if (dimToleranceInfo.DimError || (dimStatus != SolidEdgeFrameworkSupport_VALRETIA.DimStatusConstants.igDimNormal
                && dimStatus != SolidEdgeFrameworkSupport_VALRETIA.DimStatusConstants.igDimInformation
                && dimStatus != SolidEdgeFrameworkSupport_VALRETIA.DimStatusConstants.igDimGeneratedLimits))
                _hasError = true;
            // Also fires if _hasError was already set before this call, so the status text is used
            // as the message in that case too.
            if (_hasError)
                _errorMessage = modOptions.DimStatusLocalTexts[dimStatus];
            // Later checks overwrite the message, so when several problems exist the last one
            // found wins: limit order beats tolerance text, which beats status.
            if (dimToleranceInfo.TolErrorMessage != "")
            {
                _hasError = true;
                _errorMessage = modOptions.DimToleranceErrorText1 + ":" + dimToleranceInfo.TolErrorMessage;
            }
            if (ToleranceLower > ToleranceUpper)
            {
                _hasError = true;
                _errorMessage = modOptions.DimToleranceErrorText3;
            }
        }

    }
}
