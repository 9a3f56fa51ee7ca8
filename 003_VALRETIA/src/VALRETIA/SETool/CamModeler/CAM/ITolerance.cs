/*
 * Describes one tolerance entry: the names of the tolerance and its element, its value and MKS
 * value, unit data with a converter, the class and limits, the dimension status, a link to a CAM
 * action, and the error state.
 */
using VALRETIA.SETool.CamModeler.Converter;
using SolidEdgeFrameworkSupport_VALRETIA;

namespace VALRETIA.SETool.CamModeler.CAM
{
    internal interface ITolerance
    {
        string Name { get; }
        string SystemName { get; }
        string ElementName { get; }
        string ElementSystemName { get; }

        double Value { get; }
        double MKSValue { get; }
        
        bool IsAngular { get; }
        int UnitType { get; }
        int DimUnit { get; }
        IUnitValueConverter UnitConverter { get; }

        ICamAction CamAction { get; }

        bool HasTolerance { get; }
        bool HasClass { get; }
        DimStatusConstants DimStatus { get; }

        bool IsPMI { get; }
        bool IsDriving { get; }

        string ToleranceClass { get; }
        double ToleranceUpper { get; }
        double ToleranceLower { get; }

        CamWorker.EToleranceType ElementType { get; }
        string Formula { get; }
        string ErrorMessage { get; set; }
        bool HasError { get; }

        void UpdateValue(double value);
    }
}
