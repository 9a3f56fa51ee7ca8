/*
 * Marks a part or assembly as a CAM model by storing model-level options in its "PBUCAMAction"
 * attribute set, and reads those options back into a ModelOptions instance. The public overloads
 * resolve the object that carries the attributes: the first model of a part, or the Occurrences
 * collection of an assembly. They then delegate to shared private read, set and clear helpers.
 * Reading overwrites a ModelOptions value only when its stored text parses and passes the checks,
 * so the caller's configuration acts as the defaults. Writing always stamps the current UTC time.
 */
using System;
using System.Globalization;
using VALRETIA.SolidEdge.Model;
using log4net;
using System.Reflection;
using SolidEdgeAssembly_VALRETIA;
using ToolOptionValues = VALRETIA.SETool.CamModeler.ToolOptionValues;

namespace VALRETIA.SETool.CamModeler.CAM
{
    internal class CamAttributesModel
    {
        /// <summary>
        /// Attribute keys for the model-level set; the reader and writer must agree on them.
        /// </summary>
        internal const string ATTR_IS_CAM_MODEL = "IsCamModel";
        internal const string ATTR_GEN_MODE = "CAMGenerateMode";
        internal const string ATTR_DATE_CAM_MODEL = "CamModelGenerateDate";
        internal const string ATTR_DEF_CALCULATION = "Calculation";
        internal const string ATTR_DIM_FILTER = "DimensionFilter";
        internal const string ATTR_USE_SYNCH = "UseSynchDimensions";

        /// <summary>
        /// Returns true only when the stored IsCamModel flag parses as true; as a side effect it
        /// may also change modelConfig.
        /// </summary>
        internal static bool GetCAMModelAttributes(
            SolidEdgePart_VALRETIA.PartDocument parDoc,
            ModelOptions modelConfig,
            out DateTime camModelGenerateUTCDate)
        {
            bool isCAMModel = false;
            // DateTime.MinValue tells the caller that no generation date was read.
            camModelGenerateUTCDate = DateTime.MinValue;
            if (parDoc == null) return isCAMModel;
            object cadModel = GetReferenceObject(parDoc);
            isCAMModel = ReadCAMAttributes(cadModel, modelConfig, ref camModelGenerateUTCDate);
            return isCAMModel;
        }

        internal static bool GetCAMModelAttributes(
            AssemblyDocument asmDoc,
            ModelOptions modelConfig,
            out DateTime camModelGenerateUTCDate)
        {
            bool isCAMModel = false;
            camModelGenerateUTCDate = DateTime.MinValue;
            if (asmDoc == null) return isCAMModel;
            object cadModel = GetReferenceObject(asmDoc);
            isCAMModel = ReadCAMAttributes(cadModel, modelConfig, ref camModelGenerateUTCDate);
            return isCAMModel;
        }

        internal static void SetCAMModelAttributes(
            SolidEdgePart_VALRETIA.PartDocument parDoc,
            bool isCAM,
            ModelOptions modelConfig)
        {
            if (parDoc == null) return;
            object cadModel = GetReferenceObject(parDoc);
            SetCAMAttributes(cadModel, isCAM, modelConfig);
        }

        internal static void SetCAMModelAttributes(
            AssemblyDocument asmDoc,
            bool isCAM,
            ModelOptions modelConfig)
        {
            if (asmDoc == null) return;
            object cadModel = GetReferenceObject(asmDoc);
            SetCAMAttributes(cadModel, isCAM, modelConfig);
        }

        internal static void ClearCAMModelAttributes(SolidEdgePart_VALRETIA.PartDocument parDoc)
        {
            if (parDoc == null) return;
            object cadModel = GetReferenceObject(parDoc);
            ClearAttributes(cadModel);
        }

        internal static void ClearCAMModelAttributes(AssemblyDocument asmDoc)
        {
            if (asmDoc == null) return;
            object cadModel = GetReferenceObject(asmDoc);
            ClearAttributes(cadModel);
        }

        /// <summary>
        /// Any exception from the delete is rethrown unchanged, so callers of
        /// ClearCAMModelAttributes see it.
        /// </summary>
        private static void ClearAttributes(object seElement)
        {
            try
            {
                SEAttributes attributes = new SEAttributes();
                attributes.DeleteAttributeSetByName(seElement, "PBUCAMAction");
            }
            catch (Exception)
            {

                throw;
            }

        }

        private static object GetReferenceObject(SolidEdgePart_VALRETIA.PartDocument ParDoc)
        {
            // Item(1) is the first model of the part; the part's attributes are stored on it.
            return ParDoc.Models.Item(1);
        }

        private static object GetReferenceObject(AssemblyDocument AsmDoc)
        {
            // For assemblies the attributes are stored on the Occurrences collection object.
            return AsmDoc.Occurrences;
        }

        private static bool ReadCAMAttributes(
            object cadObject,
            ModelOptions modelConfig,
            ref DateTime camModelGenerateUTCDate)
        {
            bool isCAM = false;
            if (cadObject == null) return isCAM;

            SEAttributes attributes = new SEAttributes();
            attributes.AttributeListName = "PBUCAMAction";
            // Without attributes the method returns false and leaves modelConfig untouched.
            if (attributes.get_AttributesCount(cadObject) <= 0) return isCAM;

            // These locals start at neutral values so that a value failing to parse changes
            // nothing.
            CamWorker.EModelGenerateMode generateModeAtt = CamWorker.EModelGenerateMode.GenerateUndefined;
            ToolOptionValues.EDimSelectOption dimSelectOption = ToolOptionValues.EDimSelectOption.UserDefined;

            // A missing or unparsable flag leaves isCAM false, and then none of the other stored
            // options are applied.
            bool.TryParse(attributes.GetAttributeByName(cadObject, ATTR_IS_CAM_MODEL), out isCAM);
            if (isCAM)
            {
                int intValue;
                if (int.TryParse(attributes.GetAttributeByName(cadObject, ATTR_GEN_MODE), out intValue))
                {
                    generateModeAtt = (CamWorker.EModelGenerateMode)intValue;
                    // A stored GenerateUndefined is ignored, and the configured generate mode
                    // stays as it is.
                    if (generateModeAtt != CamWorker.EModelGenerateMode.GenerateUndefined)
                    {
                        modelConfig.GenerateMode = generateModeAtt;
                    }
                }

                if (int.TryParse(attributes.GetAttributeByName(cadObject, ATTR_DEF_CALCULATION), out intValue))
                {
                    // IsDefined rejects integers that match no enum member; the generate mode
                    // above is cast without this check.
                    if (Enum.IsDefined(typeof(ToolOptionValues.ETypeOfCalculation), intValue))
                    {
                        // A stored meanCalc is not applied, so the configured default calculation
                        // type is kept in that case.
                        if (intValue != (int)ToolOptionValues.ETypeOfCalculation.meanCalc)
                        {
                            modelConfig.DefaultCalculationType = (ToolOptionValues.ETypeOfCalculation)intValue;
                        }
                    }
                }

                if (int.TryParse(attributes.GetAttributeByName(cadObject, ATTR_DIM_FILTER), out intValue))
                {
                    if (Enum.IsDefined(typeof(ToolOptionValues.EDimSelectOption), intValue))
                    {
                        dimSelectOption = (ToolOptionValues.EDimSelectOption)intValue;
                        // A stored SelectDimsWithClassAndTol is likewise skipped, and the
                        // configured selection option remains.
                        if (dimSelectOption != ToolOptionValues.EDimSelectOption.SelectDimsWithClassAndTol)
                        {
                            modelConfig.DimensionSelectOption = dimSelectOption;
                        }
                    }
                }

                bool checkSynch;
                // The synchronous-dimensions setting changes only when the stored text is a valid
                // boolean.
                if (bool.TryParse(attributes.GetAttributeByName(cadObject, ATTR_USE_SYNCH), out checkSynch))
                {
                    modelConfig.ProcessSynchDimensions = checkSynch;
                }

                DateTime dateTimeValue;
                // The date was written in the invariant sortable format without a zone marker, so
                // the parsed value has DateTimeKind.Unspecified even though it came from UtcNow.
                if (DateTime.TryParse(attributes.GetAttributeByName(cadObject, ATTR_DATE_CAM_MODEL), out dateTimeValue))
                {
                    camModelGenerateUTCDate = dateTimeValue;
                }
            }
            return isCAM;
        }

        private static void SetCAMAttributes(
            object cadObject,
            bool isCAM,
            ModelOptions modelConfig)
        {
            // All six attributes are rewritten on every call, so the generation date always moves
            // to the time of the call.
            SEAttributes attributes = new SEAttributes();
            attributes.AttributeListName = "PBUCAMAction";

            attributes.SetAttributeByName(cadObject, ATTR_IS_CAM_MODEL, isCAM.ToString());
            // Enum options are stored as integers, which ReadCAMAttributes parses and checks.
            attributes.SetAttributeByName(cadObject, ATTR_GEN_MODE, ((int)modelConfig.GenerateMode).ToString());
            // The "s" format with the invariant culture keeps the stored text independent of the
            // user's locale.
            attributes.SetAttributeByName(
                cadObject,
                ATTR_DATE_CAM_MODEL,
                DateTime.UtcNow.ToString("s", CultureInfo.InvariantCulture));
            attributes.SetAttributeByName(
                cadObject,
                ATTR_DEF_CALCULATION,
                ((int)modelConfig.DefaultCalculationType).ToString());
            attributes.SetAttributeByName(
                cadObject,
                ATTR_DIM_FILTER,
                ((int)modelConfig.DimensionSelectOption).ToString());
            attributes.SetAttributeByName(
                cadObject,
                ATTR_USE_SYNCH,
                modelConfig.ProcessSynchDimensions.ToString());
        }
    }
}
