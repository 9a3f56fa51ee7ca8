/*
 * Collects tolerances from the hole features and user-defined hole patterns of the first model in
 * a part document and appends them to a caller's dictionary. ReadTolerances walks holes through
 * GetSimpleHoleInfos and patterns through GetHoleUserPatternInfos. Both resolve a HoleData and
 * hand it to GetHoleTolerances, which calls one Add…Tolerance helper per feature kind, each
 * building a HoleTolerance with hole-class or unit limits. For single holes, each new diameter or
 * depth-like entry is checked against usable tolerances already present and gets an error message
 * on a match. Every result goes into both the Tolerances property and the incoming dictionary.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Windows;
using log4net;
using SolidEdgeFramework_VALRETIA;
using SolidEdgePart_VALRETIA;

namespace VALRETIA.SETool.CamModeler.CAM
{
    internal class PartHoleToleranceReader : IToleranceReader
    {
        #region Private Members
        /// <summary>
        /// Assigned only at the start of ReadTolerances, not in the constructor. The private
        /// helpers log through it, so they depend on ReadTolerances having run first.
        /// </summary>
        ILog _logger;
        ModelOptions _modelOptions;

        #endregion

        #region Constructor and Destructor
        public PartHoleToleranceReader(ModelOptions modelOptions)
        {
            _modelOptions = modelOptions;

            //// Create the new collection
            Tolerances = new Dictionary<string, ITolerance>();
        }
        #endregion

        #region Public Properties
        /// <summary>
        /// Contains the found tolerances
        /// </summary>
        public Dictionary<string, ITolerance> Tolerances { get; }
        #endregion

        #region Public Methods
        /// <summary>
        /// Reads the tolerances from the Hole and the HolePattern and checks them against the
        /// already existing tolerances.
        /// Result will be stored in the Tolerances-collection.
        /// </summary>
        /// <param name="seDocument">Current document</param>
        /// <returns>Collection with the incoming and the hole tolerances</returns>
        public Dictionary<string, ITolerance> ReadTolerances(Dictionary<string, ITolerance> tolerancesIn, SolidEdgeDocument seDocument, VALRETIA.SETool.Common.Messages userMessages)
        {
            // Logger creation sits here rather than in the constructor, so every helper called
            // below sees it set.
            _logger = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType);
            // Same reference as tolerancesIn, not a copy: entries added below also appear in the
            // caller's dictionary and in later lookups against tolerancesIn.
            Dictionary<string, ITolerance> tolerancesResult = tolerancesIn;

            // The document must be a PartDocument; for any other type the cast yields null and the
            // next line throws.
            PartDocument partDoc = seDocument as PartDocument;

            Models seModels = partDoc.Models;
            Model seModel = null;

            //// There is only one Model in the PartDocument
            if (seModels.Count <= 0)
            {
                return tolerancesResult;
            }

            // Models is a one-based collection, so Item(1) is the first and only model read.
            seModel = seModels.Item(1);

            //// We have some features in the model
            if (seModel.Holes != null && seModel.Holes.Count > 0)
            {
                foreach (Hole hole in seModel.Holes)
                {
                    // Returns an empty list for suppressed holes or when reading the hole fails,
                    // so such holes add nothing.
                    List<ITolerance> HoleTolInfos = GetSimpleHoleInfos(tolerancesIn, hole, _modelOptions, userMessages);
                    // The cast is valid because GetHoleTolerances only ever adds HoleTolerance
                    // instances to the list.
                    foreach (HoleTolerance holeTolInfo in HoleTolInfos)
                    {
                        string holeTolInfoError = String.Empty;
                        ITolerance corresDiameterTolerance = null;

                        // A diameter entry conflicts with any CAM-usable HoleDim tolerance on the
                        // same element.
                        if (holeTolInfo.HoleToleranceType == HoleTolerance.EHoleToleranceType.Diameter)
                        {
                            corresDiameterTolerance = FindDiameterTolerance(tolerancesIn, holeTolInfo);
                        }
                        // Depth, counterbore depth and head clearance entries conflict only with a
                        // usable tolerance whose SystemName is this one with colons turned into
                        // underscores. Other types, such as CounterBoreDiameter,
                        // CounterSinkDiameter and TreadDepth, are never checked.
                        if (holeTolInfo.HoleToleranceType == HoleTolerance.EHoleToleranceType.FiniteDepth ||
                                holeTolInfo.HoleToleranceType == HoleTolerance.EHoleToleranceType.CounterBoreDepth ||
                                holeTolInfo.HoleToleranceType == HoleTolerance.EHoleToleranceType.Head_Clearance)
                        {
                            corresDiameterTolerance = FindDepthTolerance(tolerancesIn, holeTolInfo);
                        }

                        // A conflict does not drop the entry: it is still added below, carrying a
                        // message built from DimToleranceErrorText4 with the element name, element
                        // type and the conflicting tolerance's name.
                        if (corresDiameterTolerance != null)
                        {
                            holeTolInfoError = string.Format(_modelOptions.DimToleranceErrorText4,
                                                               holeTolInfo.ElementName, holeTolInfo.ElementType,
                                                               corresDiameterTolerance.Name);
                            holeTolInfo.ErrorMessage = holeTolInfoError;
                        }

                        // Both Add calls throw ArgumentException if the SystemName already exists
                        // in that dictionary, which ends the whole read with an exception.
                        Tolerances.Add(holeTolInfo.SystemName, holeTolInfo);
                        tolerancesResult.Add(holeTolInfo.SystemName, holeTolInfo);
                    }
                }
            }


            //// We have some features in the model
            if (seModel.UserDefinedPatterns != null && seModel.UserDefinedPatterns.Count > 0)
            {
                // Pattern entries skip the conflict check applied to single holes and are added
                // directly, with only a debug log line each.
                foreach (UserDefinedPattern holePattern in seModel.UserDefinedPatterns)
                {
                    IEnumerable<ITolerance> holePatternTolInfos = GetHoleUserPatternInfos(tolerancesIn, holePattern, _modelOptions, userMessages);
                    foreach (ITolerance holePatternTolInfo in holePatternTolInfos)
                    {
                        _logger.DebugFormat("Dim {0}", holePatternTolInfo);
                        Tolerances.Add(holePatternTolInfo.SystemName, holePatternTolInfo);
                        tolerancesResult.Add(holePatternTolInfo.SystemName, holePatternTolInfo);
                    }
                }
            }
            
            return tolerancesResult;
        }

        /// <summary>
        /// Returns the first tolerance sharing the new entry's ElementSystemName that is a HoleDim
        /// and whose CamAction is usable, or null when none qualifies or none shares the element.
        /// </summary>
        private ITolerance FindDiameterTolerance(Dictionary<string, ITolerance> tolerancesIn, ITolerance newTolerance)
        {
            ITolerance corresHoleTol = null;
            List<ITolerance> tols = ToleranceQuery.GetByElementName(tolerancesIn, newTolerance.ElementSystemName).ToList();
            foreach (ITolerance tol in tols)
            {
                if (tol.ElementType == CamWorker.EToleranceType.HoleDim && (tol.CamAction.IsCamUsable == true))
                {
                    corresHoleTol = tol;
                    break;
                }
            }
            return corresHoleTol;
        }

        /// <summary>
        /// Returns the first CAM-usable tolerance on the same element whose SystemName equals the
        /// new SystemName with every ':' replaced by '_'. For example, "a:b:c" is compared as
        /// "a_b_c". Returns null when nothing matches.
        /// </summary>
        private ITolerance FindDepthTolerance(Dictionary<string, ITolerance> tolerancesIn, ITolerance newTolerance)
        {
            ITolerance corresHoleTol = null;
            List<ITolerance> tols = ToleranceQuery.GetByElementName(tolerancesIn, newTolerance.ElementSystemName).ToList();
            foreach (ITolerance tol in tols)
            {
                if (tol.SystemName == newTolerance.SystemName.Replace(":", "_") && (tol.CamAction.IsCamUsable == true))
                {
                    corresHoleTol = tol;
                    break;
                }
            }
            return corresHoleTol;
        }
        #endregion

        #region Private Methods

        /// <summary>
        /// Extracts the tolerances from a single Hole and stores them in the HoleTolerance structs
        /// </summary>
        /// <param name="hole">Hole which should be checked</param>
        /// <param name="modelOptions"></param>
        /// <param name="userMessages"></param>
        /// <returns>List with Hole tolerances</returns>
        private List<ITolerance> GetSimpleHoleInfos(Dictionary<string, ITolerance> tolerancesIn, Hole hole, ModelOptions modelOptions, VALRETIA.SETool.Common.Messages userMessages)
        {
            // Stays empty if GetHoleTolerances throws, because the assignment below then never
            // happens.
            List<ITolerance> HoleTolInfos = new List<ITolerance>();

            //// If Hole is suppressed - ignore it
            if (hole.Suppress)
            {
                _logger.Info("Ignore suppressed hole " + hole.Name);
                return new List<ITolerance>();
            }

            try
            {
                HoleData seHoleData = hole.HoleData as HoleData;
                double finiteDepthValue = 0;
                // Only a finite-depth extent supplies a depth; other extents leave 0, which makes
                // AddDepthTolerance skip the depth entry.
                if (hole.ExtentType == FeaturePropertyConstants.igDepth)
                {
                    finiteDepthValue = hole.Depth;
                }
                // isPattern is false, and the entries are named after the hole itself.
                HoleTolInfos = GetHoleTolerances(tolerancesIn, finiteDepthValue, seHoleData, hole.Name, hole.SystemName, false, modelOptions, userMessages);
            }
            catch (Exception e)
            {
                _logger.ErrorFormat("Hole {0}, Error={1}", hole.DisplayName, e.Message);
            }

            return HoleTolInfos;
        }

        /// <summary>
        /// Extracts the tolerances from the first Hole of a pattern and stores them in the HoleTolerance structs
        /// </summary>
        /// <param name="holePattern">Hole pattern which should be checked</param>
        /// <param name="modelOptions"></param>
        /// <param name="userMessages"></param>
        /// <returns>List with Hole tolerances</returns>
        private IEnumerable<ITolerance> GetHoleUserPatternInfos(Dictionary<string, ITolerance> tolerancesIn, UserDefinedPattern holePattern, ModelOptions modelOptions, VALRETIA.SETool.Common.Messages userMessages)
        {
            List<ITolerance> HoleTolInfos = new List<ITolerance>();

            //// If Hole is suppressed - ignore it
            if (holePattern.Suppress)
            {
                _logger.Info("Ignore suppressed hole pattern " + holePattern.Name);
                return new List<ITolerance>();
            }

            try
            {
                // Starts as an empty object array; GetInputFeatures replaces it through the ref
                // parameter with the pattern's input features.
                Array holeInputArray = Array.CreateInstance(typeof(object), 0);
                holePattern.GetInputFeatures(ref holeInputArray);
                if (holeInputArray.Length == 0)
                {
                    return HoleTolInfos;
                }
                Hole hole = null;
                HoleData seHoleData = null;
                double finiteDepthValue = 0;

                // Only the first input feature is read, and every hole in the pattern is assumed
                // to share its data. If that feature is not a Hole, the pattern yields nothing.
                hole = holeInputArray.GetValue(0) as Hole;
                if (hole == null)
                {
                    return HoleTolInfos;
                }


                seHoleData = hole.HoleData as HoleData;
                if (hole.ExtentType == FeaturePropertyConstants.igDepth)
                {
                    finiteDepthValue = hole.Depth;
                }
                // Names come from the pattern rather than the hole, and isPattern is true, so
                // pattern entries carry the pattern's Name and SystemName.
                HoleTolInfos = GetHoleTolerances(tolerancesIn, finiteDepthValue, seHoleData, holePattern.Name, holePattern.SystemName, true, modelOptions, userMessages);
                return HoleTolInfos;
            }
            catch (Exception e)
            {
                _logger.ErrorFormat("Hole {0}, Error={1}", holePattern.DisplayName, e.Message);
            }

            return HoleTolInfos;
        }

        /// <summary>
        /// Tries each tolerance kind in a fixed order: diameter, depth, counterbore depth,
        /// counterbore diameter, head clearance, countersink diameter, thread depth. That order is
        /// the order of the returned list. Each helper decides on its own whether its kind applies.
        /// </summary>
        private List<ITolerance> GetHoleTolerances(Dictionary<string, ITolerance> tolerances, double holeDepth, HoleData seHoleData, string holeName, string holeSystemName, bool isPattern, ModelOptions modelOptions, VALRETIA.SETool.Common.Messages userMessages)
        {
            List<ITolerance> HoleTolInfos = new List<ITolerance>();
            // The callers cast with "as", so HoleData of another type arrives here as null and
            // produces no entries.
            if (seHoleData == null)
            {
                return HoleTolInfos;
            }

            try
            {
                AddDiameterTolerance(HoleTolInfos, seHoleData, holeName, holeSystemName, isPattern, modelOptions, userMessages);

                AddDepthTolerance(HoleTolInfos, seHoleData, holeDepth, holeName, holeSystemName, isPattern, modelOptions, userMessages);

                AddCounterBoreDepthTolerance(HoleTolInfos, seHoleData, holeName, holeSystemName, isPattern, modelOptions, userMessages);

                AddCounterBoreDiameterTolerance(HoleTolInfos, seHoleData, holeName, holeSystemName, isPattern, modelOptions, userMessages);

                AddHeadClearanceTolerance(HoleTolInfos, seHoleData, holeName, holeSystemName, isPattern, modelOptions, userMessages);

                AddCounterSinkDiameterTolerance(HoleTolInfos, seHoleData, holeName, holeSystemName, isPattern, modelOptions, userMessages);

                AddThreadDepthTolerance(HoleTolInfos, seHoleData, holeName, holeSystemName, isPattern, modelOptions, userMessages);
            }
            catch (Exception)
            {
            }

            return HoleTolInfos;
        }

        /// <summary>
        /// Extracts the diameter information from HoleData and add it, if available, to the holeTolInfos List
        /// </summary>
        /// <param name="HoleTolInfos">List with found Hole tolerances</param>
        /// <param name="seHoleData">Hole from where the information should be extracted</param>
        /// <param name="holeName">Name of the hole which should be used</param>
        /// <param name="isPattern">True if this dimension is part of a pattern</param>
        /// <param name="modelOptions"></param>
        /// <param name="userMessages"></param>
        private void AddDiameterTolerance(List<ITolerance> HoleTolInfos, HoleData seHoleData, string holeName, string holeSystemName, bool isPattern, ModelOptions modelOptions, VALRETIA.SETool.Common.Messages userMessages)
        {
            HoleTolerance holeTolInfo = null;
            if (seHoleData.TreatmentType == FeaturePropertyConstants.igThreaded)
            {
                return;
            }
            if (seHoleData.IsHoleDiameterToleranceApplied > 0)
            {
                HoleTolerance.EHoleToleranceType ttype = HoleTolerance.EHoleToleranceType.Diameter;

                // Hole-class tolerances pass the class name with the class upper and lower limits.
                // Unit tolerances pass an empty class name with the unit limits. Any other
                // tolerance type adds nothing.
                if (seHoleData.HoleDiameterToleranceType == HoleToleranceTypeConstants.igHoleClassTolerance)
                {

                    // HoleToleranceNames is indexed by the enum's integer value, so the array must
                    // hold an entry at every EHoleToleranceType value used here.
                    holeTolInfo = new HoleTolerance(seHoleData, holeName, holeSystemName, ttype, modelOptions.HoleToleranceNames[(int)ttype], isPattern, seHoleData.HoleDiameter,
                                                  seHoleData.HoleDiameterToleranceHoleClassName, seHoleData.HoleDiameterToleranceHoleClassUpper,
                                                  seHoleData.HoleDiameterToleranceHoleClassLower, modelOptions, userMessages);
                }
                else if (seHoleData.HoleDiameterToleranceType == HoleToleranceTypeConstants.igUnitTolerance)
                {
                    holeTolInfo = new HoleTolerance(seHoleData, holeName, holeSystemName, ttype, modelOptions.HoleToleranceNames[(int)ttype], isPattern, seHoleData.HoleDiameter,
                                                  "", seHoleData.HoleDiameterUnitToleranceUpper,
                                                  seHoleData.HoleDiameterUnitToleranceLower, modelOptions, userMessages);
                }
                else
                {
                    return;
                }

                HoleTolInfos.Add(holeTolInfo);
            }
        }

        /// <summary>
        /// Extracts the depth information from HoleData and add it, if available, to the holeTolInfos List
        /// </summary>
        /// <param name="HoleTolInfos">List with found Hole tolerances</param>
        /// <param name="seHoleData">Hole from where the information should be extracted</param>
        /// <param name="depth">Depth of the hole which should be used</param>
        /// <param name="holeName">Name of the hole which should be used</param>
        /// <param name="isPattern">True if this dimension is part of a pattern</param>
        /// <param name="modelOptions"></param>
        /// <param name="userMessages"></param>
        private void AddDepthTolerance(List<ITolerance> HoleTolInfos, HoleData seHoleData, double depth, string holeName, string holeSystemName, bool isPattern, ModelOptions modelOptions, VALRETIA.SETool.Common.Messages userMessages)
        {
            HoleTolerance holeTolInfo = null;

            // A zero depth means the caller found no finite extent, so no depth tolerance is read
            // even if one is flagged as applied.
            if (depth == 0)
            {
                return;
            }

            if (seHoleData.IsHoleDepthToleranceApplied > 0)
            {
                HoleTolerance.EHoleToleranceType ttype = HoleTolerance.EHoleToleranceType.FiniteDepth;
                if (seHoleData.HoleDepthToleranceType == HoleToleranceTypeConstants.igHoleClassTolerance)
                {
                    // Uses the depth passed in by the caller (hole.Depth) rather than a value from
                    // HoleData.
                    holeTolInfo = new HoleTolerance(seHoleData, holeName, holeSystemName, ttype, modelOptions.HoleToleranceNames[(int)ttype], isPattern, depth,
                                                  seHoleData.HoleDepthToleranceHoleClassName, seHoleData.HoleDepthToleranceHoleClassUpper,
                                                  seHoleData.HoleDepthToleranceHoleClassLower, modelOptions, userMessages);
                }
                else if (seHoleData.HoleDepthToleranceType == HoleToleranceTypeConstants.igUnitTolerance)
                {
                    holeTolInfo = new HoleTolerance(seHoleData, holeName, holeSystemName, ttype, modelOptions.HoleToleranceNames[(int)ttype], isPattern, depth,
                                                  "", seHoleData.HoleDepthUnitToleranceUpper,
                                                  seHoleData.HoleDepthUnitToleranceLower, modelOptions, userMessages);
                }
                else
                {
                    return;
                }

                HoleTolInfos.Add(holeTolInfo);
            }
        }

        /// <summary>
        /// Extracts the counter bore depth information from HoleData and add it, if available, to the holeTolInfos List
        /// </summary>
        /// <param name="HoleTolInfos">List with found Hole tolerances</param>
        /// <param name="seHoleData">Hole from where the information should be extracted</param>
        /// <param name="holeName">Name of the hole which should be used</param>
        /// <param name="isPattern">True if this dimension is part of a pattern</param>
        /// <param name="modelOptions"></param>
        /// <param name="userMessages"></param>
        private void AddCounterBoreDepthTolerance(List<ITolerance> HoleTolInfos, HoleData seHoleData, string holeName, string holeSystemName, bool isPattern, ModelOptions modelOptions, VALRETIA.SETool.Common.Messages userMessages)
        {
            HoleTolerance holeTolInfo = null;
            // Counterbore depth is read only for counterbored holes.
            if (seHoleData.HoleType != FeaturePropertyConstants.igCounterbored)
            {
                return;
            }

            if (seHoleData.IsCounterBoreDepthToleranceApplied > 0)
            {
                HoleTolerance.EHoleToleranceType ttype = HoleTolerance.EHoleToleranceType.CounterBoreDepth;
                if (seHoleData.CounterBoreDepthToleranceType == HoleToleranceTypeConstants.igHoleClassTolerance)

                {
                    holeTolInfo = new HoleTolerance(seHoleData, holeName, holeSystemName, ttype, modelOptions.HoleToleranceNames[(int)ttype], isPattern, seHoleData.CounterboreDepth,
                                                  seHoleData.CounterBoreDepthToleranceHoleClassName, seHoleData.CounterBoreDepthToleranceHoleClassUpper,
                                                  seHoleData.CounterBoreDepthToleranceHoleClassLower, modelOptions, userMessages);
                }
                else if (seHoleData.CounterBoreDepthToleranceType == HoleToleranceTypeConstants.igUnitTolerance)
                {
                    holeTolInfo = new HoleTolerance(seHoleData, holeName, holeSystemName, ttype, modelOptions.HoleToleranceNames[(int)ttype], isPattern, seHoleData.CounterboreDepth,
                                                  "", seHoleData.CounterBoreDepthUnitToleranceUpper,
                                                  seHoleData.CounterBoreDepthUnitToleranceLower, modelOptions, userMessages);
                }
                else
                {
                    return;
                }

                HoleTolInfos.Add(holeTolInfo);
            }
        }

        /// <summary>
        /// Extracts the counter bore diameter information from HoleData and add it, if available, to the holeTolInfos List
        /// </summary>
        /// <param name="HoleTolInfos">List with found Hole tolerances</param>
        /// <param name="seHoleData">Hole from where the information should be extracted</param>
        /// <param name="holeName">Name of the hole which should be used</param>
        /// <param name="isPattern">True if this dimension is part of a pattern</param>
        /// <param name="modelOptions"></param>
        /// <param name="userMessages"></param>
        private void AddCounterBoreDiameterTolerance(List<ITolerance> HoleTolInfos, HoleData seHoleData, string holeName, string holeSystemName, bool isPattern, ModelOptions modelOptions, VALRETIA.SETool.Common.Messages userMessages)
        {
            HoleTolerance holeTolInfo = null;
            // Counterbore diameter is read only for counterbored holes, under the same rule as the
            // depth.
            if (seHoleData.HoleType != FeaturePropertyConstants.igCounterbored)
            {
                return;
            }

            if (seHoleData.IsCounterBoreDiameterToleranceApplied > 0)
            {
                HoleTolerance.EHoleToleranceType ttype = HoleTolerance.EHoleToleranceType.CounterBoreDiameter;
                if (seHoleData.CounterBoreDiameterToleranceType == HoleToleranceTypeConstants.igHoleClassTolerance)
                {
                    holeTolInfo = new HoleTolerance(seHoleData, holeName, holeSystemName, ttype, modelOptions.HoleToleranceNames[(int)ttype], isPattern, seHoleData.CounterboreDiameter,
                                                  seHoleData.CounterBoreDiameterToleranceHoleClassName, seHoleData.CounterBoreDiameterToleranceHoleClassUpper,
                                                  seHoleData.CounterBoreDiameterToleranceHoleClassLower, modelOptions, userMessages);
                }
                else if (seHoleData.CounterBoreDiameterToleranceType == HoleToleranceTypeConstants.igUnitTolerance)
                {
                    holeTolInfo = new HoleTolerance(seHoleData, holeName, holeSystemName, ttype, modelOptions.HoleToleranceNames[(int)ttype], isPattern, seHoleData.CounterboreDiameter,
                                                  "", seHoleData.CounterBoreDiameterUnitToleranceUpper,
                                                  seHoleData.CounterBoreDiameterUnitToleranceLower, modelOptions, userMessages);
                }
                else
                {
                    return;
                }

                HoleTolInfos.Add(holeTolInfo);
            }
        }


        private void AddHeadClearanceTolerance(List<ITolerance> HoleTolInfos, HoleData seHoleData, string holeName, string holeSystemName, bool isPattern, ModelOptions modelOptions, VALRETIA.SETool.Common.Messages userMessages)
        {
            HoleTolerance holeTolInfo = null;

            // Head clearance is read only for counterdrilled holes.
            if (seHoleData.HoleType != FeaturePropertyConstants.igCounterdrilled)
            {
                return;
            }

            if (seHoleData.IsHeadClearanceToleranceApplied > 0)
            {
                HoleTolerance.EHoleToleranceType ttype = HoleTolerance.EHoleToleranceType.Head_Clearance;
                if (seHoleData.HeadClearanceToleranceType == HoleToleranceTypeConstants.igHoleClassTolerance)
                {
                    holeTolInfo = new HoleTolerance(seHoleData, holeName, holeSystemName, ttype, modelOptions.HoleToleranceNames[(int)ttype], isPattern, seHoleData.HeadClearance,
                                                  seHoleData.HeadClearanceToleranceHoleClassName, seHoleData.HeadClearanceToleranceHoleClassUpper,
                                                  seHoleData.HeadClearanceToleranceHoleClassLower, modelOptions, userMessages);
                }
                else if (seHoleData.HeadClearanceToleranceType == HoleToleranceTypeConstants.igUnitTolerance)
                {
                    holeTolInfo = new HoleTolerance(seHoleData, holeName, holeSystemName, ttype, modelOptions.HoleToleranceNames[(int)ttype], isPattern, seHoleData.HeadClearance,
                                                  "", seHoleData.HeadClearanceUnitToleranceUpper,
                                                  seHoleData.HeadClearanceUnitToleranceLower, modelOptions, userMessages);
                }
                else
                {
                    return;
                }

                HoleTolInfos.Add(holeTolInfo);
            }
        }

        private void AddCounterSinkDiameterTolerance(List<ITolerance> HoleTolInfos, HoleData seHoleData, string holeName, string holeSystemName, bool isPattern, ModelOptions modelOptions, VALRETIA.SETool.Common.Messages userMessages)
        {
            HoleTolerance holeTolInfo = null;

            // This entry is gated on the counterdrilled hole type, not on a countersink type, so
            // countersink diameters of other hole types are not read.
            if (seHoleData.HoleType != FeaturePropertyConstants.igCounterdrilled)
            {
                return;
            }

            if (seHoleData.IsCounterSinkDiameterToleranceApplied > 0)
            {
                HoleTolerance.EHoleToleranceType ttype = HoleTolerance.EHoleToleranceType.CounterSinkDiameter;
                if (seHoleData.CounterSinkDiameterToleranceType == HoleToleranceTypeConstants.igHoleClassTolerance)
                {
                    holeTolInfo = new HoleTolerance(seHoleData, holeName, holeSystemName, ttype, modelOptions.HoleToleranceNames[(int)ttype], isPattern, seHoleData.CountersinkDiameter,
                                                  seHoleData.CounterSinkDiameterToleranceHoleClassName, seHoleData.CounterSinkDiameterToleranceHoleClassUpper,
                                                  seHoleData.CounterSinkDiameterToleranceHoleClassLower, modelOptions, userMessages);
                }
                else if (seHoleData.CounterSinkDiameterToleranceType == HoleToleranceTypeConstants.igUnitTolerance)
                {
                    holeTolInfo = new HoleTolerance(seHoleData, holeName, holeSystemName, ttype, modelOptions.HoleToleranceNames[(int)ttype], isPattern, seHoleData.CountersinkDiameter,
                                                  "", seHoleData.CounterSinkDiameterUnitToleranceUpper,
                                                  seHoleData.CounterSinkDiameterUnitToleranceLower, modelOptions, userMessages);
                }
                else
                {
                    return;
                }

                HoleTolInfos.Add(holeTolInfo);
            }
        }

        private void AddThreadDepthTolerance(List<ITolerance> HoleTolInfos, HoleData seHoleData, string holeName, string holeSystemName, bool isPattern, ModelOptions modelOptions, VALRETIA.SETool.Common.Messages userMessages)
        {
            HoleTolerance holeTolInfo = null;

            // No hole-type check applies: any hole with the thread taper depth flag above zero
            // yields an entry. Its value is ThreadDepth, paired with the ThreadTaperDepth limits
            // and class name.
            if (seHoleData.IsThreadTaperDepthToleranceApplied > 0)
            {

                HoleTolerance.EHoleToleranceType ttype = HoleTolerance.EHoleToleranceType.TreadDepth;

                if (seHoleData.ThreadTaperDepthToleranceType == HoleToleranceTypeConstants.igHoleClassTolerance)
                {
                    holeTolInfo = new HoleTolerance(seHoleData, holeName, holeSystemName, ttype, modelOptions.HoleToleranceNames[(int)ttype], isPattern, seHoleData.ThreadDepth,
                                                  seHoleData.ThreadTaperDepthToleranceHoleClassName, seHoleData.ThreadTaperDepthToleranceHoleClassUpper,
                                                  seHoleData.ThreadTaperDepthToleranceHoleClassLower, modelOptions, userMessages);
                }
                else if (seHoleData.ThreadTaperDepthToleranceType == HoleToleranceTypeConstants.igUnitTolerance)
                {
                    holeTolInfo = new HoleTolerance(seHoleData, holeName, holeSystemName, ttype, modelOptions.HoleToleranceNames[(int)ttype], isPattern, seHoleData.ThreadDepth,
                                                  "", seHoleData.ThreadTaperDepthUnitToleranceUpper,
                                                  seHoleData.ThreadTaperDepthUnitToleranceLower, modelOptions, userMessages);
                }
                else
                {
                    return;
                }

                HoleTolInfos.Add(holeTolInfo);
            }
        }
        #endregion
    }
}
