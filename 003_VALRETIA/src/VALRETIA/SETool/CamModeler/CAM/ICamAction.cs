/*
 * Defines the contract for one CAM action tied to a model element. It covers identity and order,
 * nominal and CAM values with their rounding digits, the calculation type and enabled flag, and
 * operations that prepare, write, clear or change values in a document, each reporting success as
 * a bool.
 */
namespace VALRETIA.SETool.CamModeler.CAM
{
    using SolidEdgeFramework_VALRETIA;

    interface ICamAction
    {
        string Key { get; }
        string Name { get; }
        int OrderNumber { get; set; }

        string ElementName { get; }
        string ElementSystemName { get; }

        bool IsCamUsable { get; }
        CamWorker.EModelGenerateMode CamGenerateMode { get; }

        ToolOptionValues.ETypeOfCalculation CalculationType { get; set; }

        bool HasCamAttribute { get; }
        bool HasNominalValue { get; }

        bool Enabled { get; set; }

        double NominalValue { get; }
        int DecimalsRound { get; }

        double CamValue { get; }
        double CamRoundedValue { get; }
       

        void UpdateValues(ModelOptions modOptions);

        bool PrepareCamElement(SolidEdgeDocument seDoc);
        bool SetCamInfos(SolidEdgeDocument seDoc);
        bool ClearCamInfos(SolidEdgeDocument seDoc);

        bool ChangeValue(SolidEdgeDocument seDoc, bool useCamValue, bool removeTolerances, bool forceDriving);
    }
}
