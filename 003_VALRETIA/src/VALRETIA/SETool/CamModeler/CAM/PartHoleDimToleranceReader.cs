/*
 * Derives hole tolerances from the first model of a part. Each ordered, unsuppressed hole
 * contributes the dimensions of its profile, and each user-defined pattern contributes those of
 * the profiles lying on its pattern plane. GetHoleDims decides for each dimension. One already in
 * the shared dictionary is replaced by a HoleDimTolerance when it is a diameter with class or
 * tolerance. Any other unconstrained dimension without a formula is added when it matches the hole
 * diameter. Within one profile, only the first dimension with class or tolerance is accepted
 * cleanly, and an unknown diameter gives each accepted dimension an error text.
 */
using VALRETIA.Framework.Math;
using VALRETIA.SETool.Common;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;

namespace VALRETIA.SETool.CamModeler.CAM
{
    internal class PartHoleDimToleranceReader : IToleranceReader
    {
        private log4net.ILog _logger;
        private ModelOptions _modelOptions;

        public PartHoleDimToleranceReader(ModelOptions modelOptions)
        {
            _modelOptions = modelOptions;
            Tolerances = new Dictionary<string, ITolerance>();
        }

        public Dictionary<string, ITolerance> Tolerances { get; }
        public Dictionary<string, ITolerance> ReadTolerances(Dictionary<string, ITolerance> tolerancesIn, 
                                                             SolidEdgeFramework_VALRETIA.SolidEdgeDocument seDocument,
                                                             Messages userMessages)
        {
            _logger = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType);
            //---
            Dictionary<string, ITolerance> allTolerances = tolerancesIn;
            // The document must be a part; otherwise the as-cast gives null and reading Models
            // throws.
            SolidEdgePart_VALRETIA.PartDocument seDoc = seDocument as SolidEdgePart_VALRETIA.PartDocument;
            SolidEdgePart_VALRETIA.Models seModels = seDoc.Models;
            SolidEdgePart_VALRETIA.Model model = null;
            if (seModels.Count <= 0)
                return allTolerances;
            // Only the first model is read, and a part without models returns the input dictionary
            // unchanged.
            model = seModels.Item(1);
            //---get hole dimensions
            if (model.Holes != null && model.Holes.Count > 0)
            {
                foreach (SolidEdgePart_VALRETIA.Hole seHole in model.Holes)
                {
                    // Returned entries are recorded in both dictionaries, and a SystemName already
                    // present makes Add throw out of this method. Entries that GetHoleDims
                    // replaced in place are not returned, so they are not added twice.
                    foreach (ITolerance holeTol in GetSimpleHoleDimensions(tolerancesIn, seHole, _modelOptions, userMessages))
                    {
                        _logger.DebugFormat("Dim {0}", holeTol);
                        Tolerances.Add(holeTol.SystemName, holeTol);
                        allTolerances.Add(holeTol.SystemName, holeTol);
                    }
                }
            }
            //---get user pattern dimensions
            if (model.UserDefinedPatterns != null && model.UserDefinedPatterns.Count > 0)
            {
                foreach (SolidEdgePart_VALRETIA.UserDefinedPattern seUDPattern in model.UserDefinedPatterns)
                {
                    foreach (ITolerance holTol in GetHoleUserPatternDimensions(tolerancesIn, seDoc, seUDPattern,
                                                                               _modelOptions, userMessages))
                    {
                        _logger.DebugFormat("Dim {0}", holTol);
                        Tolerances.Add(holTol.SystemName, holTol);
                        allTolerances.Add(holTol.SystemName, holTol);
                    }
                }
            }
            return allTolerances;
        }


        /// <summary>
        /// Returns 0.0 when the hole is null or its HoleData cannot be read; GetHoleDims treats any
        /// value not above zero as an unknown diameter.
        /// </summary>
        private double GetSimpleHoleDiameter(SolidEdgePart_VALRETIA.Hole hole)
        {
            if (hole == null)
                return 0.0;
            SolidEdgePart_VALRETIA.HoleData holeData = null;
            try
            {
                holeData = hole.HoleData as SolidEdgePart_VALRETIA.HoleData;
            }
            catch (Exception ex)
            {
                _logger.ErrorFormat("Error getting Hole Data: {0}, {1}", hole.Name, ex.Message);
            }
            if (holeData != null)
                return holeData.HoleDiameter;
            return 0.0;
        }

        /// <summary>
        /// Takes the diameter of the pattern's first input feature. It returns 0.0 if there are no
        /// inputs, if the first input is not a Hole, or if its HoleData cannot be read.
        /// </summary>
        private double GetUserPattenHoleDiameter(SolidEdgePart_VALRETIA.UserDefinedPattern userPattern)
        {
            if (userPattern == null)
                return 0.0;

            var features = Array.CreateInstance(typeof(object), 0);
            SolidEdgePart_VALRETIA.Hole planeHole = null;
            SolidEdgePart_VALRETIA.HoleData holeData = null;
            userPattern.GetInputFeatures(ref features);
            if (features.Length > 0)
            {
                planeHole = features.GetValue(0) as SolidEdgePart_VALRETIA.Hole;
                if (planeHole != null)
                {
                    try
                    {
                        holeData = planeHole.HoleData as SolidEdgePart_VALRETIA.HoleData;
                    }
                    catch (Exception ex)
                    {
                        _logger.ErrorFormat("Error getting Hole Data: {0}, {1}", planeHole.Name, ex.Message);
                    }
                }
                if (holeData != null)
                    return holeData.HoleDiameter;
                return 0.0;
            }
            return 0.0;
        }

        private static bool IsSameDiameter(ICamAction dimCamAction, double holeDiameter)
        {
            var isSame = false;
            // Both branches compare within 1e-06 as MathExt.EqualWithTolerance defines it.
            // Example: a nominal value of 0.008 matches a hole diameter of 0.0080000004.
            if (dimCamAction.HasNominalValue)
            {
                // use nominal dimension, because always available 
                isSame = MathExt.EqualWithTolerance(dimCamAction.NominalValue, holeDiameter, 1e-06);
            }
            else
            {
                // for holes without model element, the action doesn't have a nominal value :-(
                // in this case, use the CAM rounded value; this would be more precisely than take OSNAP value
                isSame = MathExt.EqualWithTolerance(dimCamAction.CamRoundedValue, holeDiameter, 1e-06);
            }
            return isSame;
        }

        private List<ITolerance> GetSimpleHoleDimensions(Dictionary<string, ITolerance> tolerances,
                                                         SolidEdgePart_VALRETIA.Hole hole,
                                                         ModelOptions modelOptions,
                                                         Messages userMessages)
        {
            var dimensions = new List<ITolerance>();
            SolidEdgePart_VALRETIA.Profile holeProfile;
            var holeDiameter = GetSimpleHoleDiameter(hole);
            // Synchronous or suppressed holes give an empty list, although their diameter has
            // already been read.
            if (hole.ModelingModeType == SolidEdgePart_VALRETIA.ModelingModeConstants.seModelingModeOrdered && !hole.Suppress)
            {
                holeProfile = hole.Profile as SolidEdgePart_VALRETIA.Profile;
                if (holeProfile != null && holeProfile.Dimensions != null)
                {
                    SolidEdgeFrameworkSupport_VALRETIA.Dimensions profdims = holeProfile.Dimensions as SolidEdgeFrameworkSupport_VALRETIA.Dimensions;
                    dimensions.AddRange(GetHoleDims(tolerances, profdims, hole.DisplayName, hole.SystemName, holeDiameter, false, modelOptions, userMessages));
                }
            }
            return dimensions;
        }

        private IEnumerable<ITolerance> GetHoleDims(Dictionary<string, ITolerance> tolerances,
                                                    SolidEdgeFrameworkSupport_VALRETIA.Dimensions dims,
                                                    string holeName, string holeSystemName, double holeDiameter,
                                                    bool isUserPattern, ModelOptions modelOptions, Messages userMessages)
        {
            var dimCollection = new List<ITolerance>();
            var foundDimWithTolerance = false;
            SolidEdgeFrameworkSupport_VALRETIA.Dimension dim;
            // Dimension collections are 1-based. foundDimWithTolerance is shared by both branches,
            // so the first toleranced diameter found in either branch causes later ones to be
            // reported with DimHoleErrorText1.
            for (int iDim = 1; iDim <= dims.Count; iDim++)
            {
                dim = dims.Item(iDim);
                // 1. get all dims that exist as dim or tolerance in hole profile
                if (tolerances.ContainsKey(dim.SystemName))
                {
                    // give hole specific information
                    HoleDimTolerance holeTolerance = HoleToleranceForDimTolerance(dim, holeDiameter, holeName, holeSystemName,
                                                                                  isUserPattern, userMessages, ref foundDimWithTolerance);
                    // A null result means the dimension is not a toleranced diameter, and the
                    // existing entry stays. A replacement is written straight into the caller's
                    // dictionary and is not added to dimCollection.
                    if (holeTolerance != null)
                    {
                        // override other profile dims
                        tolerances[dim.SystemName] = holeTolerance;
                    }
                }
                // 2. add all dims that have same diameter as hole diameter
                else if (!dim.Constraint && (dim.Formula == ""))
                {
                    // Created only for dimensions that are not yet in the dictionary, are not
                    // constraints and have an empty Formula.
                    HoleDimTolerance holeDim = new HoleDimTolerance(dim, true, modelOptions, userMessages);
                    // With no usable hole diameter, the dimension is added with DimHoleErrorText2
                    // naming the hole.
                    if (holeDiameter <= 0.0)
                    {
                        holeDim.SetHoleProperties(dim, modelOptions, true, isUserPattern, holeName, holeSystemName,
                                                  string.Format(modelOptions.DimHoleErrorText2, holeName));
                        _logger.ErrorFormat("Hole Dim {0}", holeDim);
                        dimCollection.Add(holeDim);
                    }
                    else if (IsSameDiameter(holeDim.CamAction, holeDiameter))
                    {
                        // errDesc is decided before the flag is set, so the first toleranced match
                        // stays clean. Example: with two matching toleranced diameters on one
                        // profile, the first gets no error text and sets the flag, and the second
                        // gets DimHoleErrorText1. A matching dimension without class or tolerance
                        // never gets an error here.
                        string errDesc = "";
                        if (foundDimWithTolerance)
                        {
                            if (holeDim.HasClass || holeDim.HasTolerance)
                                errDesc = string.Format(modelOptions.DimHoleErrorText1, holeName);
                        }
                        holeDim.SetHoleProperties(dim, modelOptions, true, isUserPattern, holeName, holeSystemName, errDesc);
                        dimCollection.Add(holeDim);
                        if ((holeDim.HasClass) || (holeDim.HasTolerance))
                            foundDimWithTolerance = true;
                    }
                }
            }
            return dimCollection;
        }

        private HoleDimTolerance HoleToleranceForDimTolerance(SolidEdgeFrameworkSupport_VALRETIA.Dimension dim,
                                                              double holeDiameter, string holeName,
                                                              string holeSysName, bool isUserPattern,
                                                              Messages userMessages, ref bool FoundDimWithTolerance)
        {
            // Only circular or radial diameter dimensions qualify; any other type returns null.
            if (dim.DimensionType != SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimTypeCircularDiameter &&
                dim.DimensionType != SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimTypeRadialDiameter)
            {
                return null;
            }
            HoleDimTolerance holeTol = new HoleDimTolerance(dim, isUserPattern, _modelOptions, userMessages);
            // Without class or tolerance there is nothing hole-specific to add, so null keeps the
            // existing entry.
            if (!holeTol.HasClass && !holeTol.HasTolerance)
                return null;
            if (holeDiameter <= 0.0)
            {
                holeTol.SetHoleProperties(dim, _modelOptions, true, isUserPattern, holeName, holeSysName,
                                          string.Format(_modelOptions.DimHoleErrorText2, holeName));
            }
            else if (IsSameDiameter(holeTol.CamAction, holeDiameter))
            {
                if (FoundDimWithTolerance)
                {
                    holeTol.SetHoleProperties(dim, _modelOptions, true, isUserPattern, holeName, holeSysName,
                                              string.Format(_modelOptions.DimHoleErrorText1, holeName));
                }
                else
                {
                    // The flag goes back to GetHoleDims through ref, so later dimensions in the
                    // same call get DimHoleErrorText1.
                    FoundDimWithTolerance = true;
                    holeTol.SetHoleProperties(dim, _modelOptions, true, isUserPattern, holeName, holeSysName, "");
                }
            }
            return holeTol;

        }

        private IEnumerable<ITolerance> GetHoleUserPatternDimensions(Dictionary<string, ITolerance> tolerances,
                                                                     SolidEdgePart_VALRETIA.PartDocument partDoc,
                                                                     SolidEdgePart_VALRETIA.UserDefinedPattern udPattern,
                                                                     ModelOptions modelOptions, Messages userMessages)
        {
            var dimCollection = new List<ITolerance>();
            SolidEdgePart_VALRETIA.RefPlane refPlane = null;
            SolidEdgePart_VALRETIA.Profiles profiles;
            bool isOk = false;
            var holeDiameter = GetUserPattenHoleDiameter(udPattern);
            try
            {
                // A failing PatternPlane read leaves refPlane null, which leads to the single
                // error entry below.
                refPlane = udPattern.PatternPlane as SolidEdgePart_VALRETIA.RefPlane;
            }
            catch { }
            //---
            if (refPlane != null)
            {
                // Every profile set is searched. Within a set, all profiles that lie on the
                // pattern plane and have dimensions are processed, and the search stops after the
                // first set that had one. If no profile matches, the list stays empty and no error
                // entry is made.
                foreach (SolidEdgePart_VALRETIA.ProfileSet profileSet in partDoc.ProfileSets)
                {
                    profiles = profileSet.Profiles;
                    if (profiles != null)
                    {
                        foreach (SolidEdgePart_VALRETIA.Profile profile in profiles)
                        {
                            try
                            {
                                // Exceptions from one profile are swallowed so the remaining
                                // profiles are still checked.
                                if (profile.Plane.Equals(refPlane))
                                {
                                    if (profile.Dimensions != null)
                                    {
                                        SolidEdgeFrameworkSupport_VALRETIA.Dimensions dims = profile.Dimensions as SolidEdgeFrameworkSupport_VALRETIA.Dimensions;
                                        if (dims.Count > 0)
                                        {
                                            dimCollection.AddRange(GetHoleDims(tolerances, dims, udPattern.DisplayName, udPattern.SystemName,
                                                                               holeDiameter, true, modelOptions, userMessages));
                                            isOk = true;
                                        }
                                    }
                                }
                            }
                            catch { }
                        }
                    }
                    if (isOk)
                        break;
                }
            }
            else
            {
                _logger.ErrorFormat("Error getting hole plane: {0}", udPattern.DisplayName);
                dimCollection = GetHoleDimsErrorList(udPattern.DisplayName, udPattern.SystemName, holeDiameter,
                                                     true, modelOptions, userMessages);
            }
            return dimCollection;
        }

        private List<ITolerance> GetHoleDimsErrorList(string holeName, string holeSysName, double holeDiameter, bool IsUserPattern,
                                                      ModelOptions modelOptions, Messages userMessages)
        {
            // Built without a dimension, only to carry the pattern name and DimHoleErrorText2 for
            // a pattern whose plane could not be read.
            ITolerance holeDim = new HoleDimTolerance(null, IsUserPattern, modelOptions, userMessages);
            ((HoleDimTolerance)holeDim).SetHoleProperties(null, modelOptions, true, IsUserPattern, holeName, holeSysName,
                                      string.Format(modelOptions.DimHoleErrorText2, holeName));
            return new List<ITolerance>() { holeDim };
        }
    }
}
