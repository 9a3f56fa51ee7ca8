/*
 * Finds the dimensions that size holes in the first model of a Solid Edge part, and writes hole
 * diameters back. Simple holes contribute dimensions from their own profile when ordered and
 * unsuppressed; user-defined patterns contribute dimensions from the first profile lying on the
 * pattern plane. GetHoleDims matches each profile dimension against the hole diameter, creating
 * entries for dimensions not yet in the dictionary and updating hole properties on entries already
 * there. SetHoleDimension later finds the hole or pattern again by system name and sets its
 * diameter to the rounded CAM value or back to the nominal value.
 */
using System;
using System.Collections.Generic;
using SolidEdgeFramework_VALRETIA;
using SolidEdgeFrameworkSupport_VALRETIA;
using SolidEdgePart_VALRETIA;
using log4net;

using VALRETIA.Framework.Math;
using VALRETIA.SolidEdge.Basic;

namespace VALRETIA.SETool.CamModeler
{
	internal class PartHoles
	{
		private static ILog Logger = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType);
		/// <summary>
		/// Only the first model is scanned; simple-hole results come before pattern results in the
		/// returned list.
		/// </summary>
		internal static List<SEComputedDimTolInfo> GetHoleDimensions(DimDictionay dimDictionay, PartDocument partDoc,
			ToolOptionValues.ETypeOfCalculation defaultCalculationType, ModelOptions modelOptions)
		{
			List<SEComputedDimTolInfo> retList = new List<SEComputedDimTolInfo>();
			
			Logger = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType);
			Models parts = partDoc.Models;
			Model model = null;
			if (parts.Count > 0)
			{	// model 1
				model = parts.Item(1);
				if (model.Holes != null && model.Holes.Count > 0)
				{
					foreach (Hole hole in model.Holes)
					{
						retList.AddRange(GetSimpleHoleDimensions(dimDictionay, hole, defaultCalculationType, modelOptions));
					}
				}

				if (model.UserDefinedPatterns != null && model.UserDefinedPatterns.Count > 0)
				{
					foreach (UserDefinedPattern userPattern in model.UserDefinedPatterns)
					{
						retList.AddRange(GetHoleUserPatternDimensions(dimDictionay, partDoc, userPattern, defaultCalculationType, modelOptions));
					}
				}
			}
			return retList;
		}

		/// <summary>
		/// Returns false when the document has no model or the matching feature or its hole data is
		/// not found; true after the diameter has been written.
		/// </summary>
		internal static bool SetHoleDimension(CamDimAction action, PartDocument partDoc, bool toCAM)
		{
			bool result = false;
			Models parts = partDoc.Models;
			Model model = null;

			if (parts.Count > 0)
			{	// model 1
				model = parts.Item(1);
				if (action.IsHoleUserPattern)
				{
					result = SetUserPatternHoleDimension(action, model, toCAM);
				}
				else
				{
					result = SetSimpleHoleDimension(action, model, toCAM);
				}
			}
			return result;
		}


		/// <summary>
		/// Returns 0 for a null hole, a failing HoleData read or data of another type; callers
		/// treat 0 as an unknown diameter.
		/// </summary>
		private static double GetSimpleHoleDiameter(Hole hole)
		{
			if (hole == null)
				return 0;

			HoleData holeData = null;
			try
			{
				holeData = hole.HoleData as HoleData;
			}
			catch (Exception e)
			{
				Logger.ErrorFormat("Error getting Hole Data: {0}, {1}", hole.Name, e.Message);
			}
			if (holeData != null)
			{
				return holeData.HoleDiameter;
			}
			return 0;
		}

		/// <summary>
		/// The pattern's first input feature is taken as its hole; any other case yields 0, meaning
		/// unknown.
		/// </summary>
		private static double GetUserPattenHoleDiameter(UserDefinedPattern userPattern)
		{
			if (userPattern == null)
				return 0;
			// An empty array is passed by ref so GetInputFeatures can replace it with the
			// features.
			Array inputFeatureArray = Array.CreateInstance(typeof(object), 0);
			userPattern.GetInputFeatures(ref inputFeatureArray);
			Hole holeInPattern = null;
			HoleData holeData = null;
			if (inputFeatureArray.Length > 0)
			{
				holeInPattern = inputFeatureArray.GetValue(0) as Hole;
				if (holeInPattern != null)
				{
					try
					{
						holeData = holeInPattern.HoleData as HoleData;
					}
					catch (Exception e)
					{
						Logger.ErrorFormat("Error getting Hole Data: {0}, {1}", holeInPattern.Name, e.Message);
					}
				}
				if (holeData != null)
				{
					return holeData.HoleDiameter;
				}
				return 0;
			}
			return 0;
		}
		#region Set from Model

		/// <summary>
		/// The loop does not stop at a match, so if several holes share the system name the last
		/// one's data is written.
		/// </summary>
		private static bool SetSimpleHoleDimension(CamDimAction action, Model model, bool toCAM)
		{
			HoleData holeData = null;
			if (model.Holes != null && model.Holes.Count > 0)
			{
				foreach (Hole hole in model.Holes)
				{
					if (hole.SystemName == action.HoleFeatureSystemName)
					{
						holeData = hole.HoleData as HoleData;
					}
				}
				if (holeData != null)
				{
					if (toCAM)
						holeData.HoleDiameter = action.CalcRoundedValue;
					else
						holeData.HoleDiameter = action.DimNominalValue;
					return true;
				}
				return false;
			}
			return false;
		}

		/// <summary>
		/// Stops at the first pattern with the action's system name and writes the diameter of that
		/// pattern's first input hole.
		/// </summary>
		private static bool SetUserPatternHoleDimension(CamDimAction action, Model model, bool toCAM)
		{
			UserDefinedPattern userPattern = null;
			Array inputFeatureArray = Array.CreateInstance(typeof(object), 0);
			Hole holeInPattern;
			HoleData holeData = null;

			if (model.UserDefinedPatterns != null && model.UserDefinedPatterns.Count > 0)
			{
				foreach (UserDefinedPattern udPattern in model.UserDefinedPatterns)
				{
					if (udPattern.SystemName == action.HoleFeatureSystemName)
					{
						userPattern = udPattern;
						break;
					}
				}
			}

			if (userPattern != null)
			{
				userPattern.GetInputFeatures(ref inputFeatureArray);
				if (inputFeatureArray.Length > 0)
				{
					holeInPattern = inputFeatureArray.GetValue(0) as Hole;
					if (holeInPattern != null)
					{
						holeData = holeInPattern.HoleData as HoleData;
					}
					if (holeData != null)
					{
						if (toCAM)
							holeData.HoleDiameter = action.CalcRoundedValue;
						else
							holeData.HoleDiameter = action.DimNominalValue;
						return true;
					}
				}
			}
			return false;
		}
		#endregion

		private static List<SEComputedDimTolInfo> GetSimpleHoleDimensions(DimDictionay dimDictionay, Hole hole,
			ToolOptionValues.ETypeOfCalculation defaultCalculationType, ModelOptions modelOptions)
		{
			List<SEComputedDimTolInfo> retList = new List<SEComputedDimTolInfo>();
			Dimensions profileDimensions;

			// The diameter is read even for holes the mode and suppression test below then skip.
			double holeDiameter = GetSimpleHoleDiameter(hole);

			if (hole.ModelingModeType == ModelingModeConstants.seModelingModeOrdered && !hole.Suppress)
			{
				Profile profile = hole.Profile as Profile;
				if (profile != null && profile.Dimensions != null)
				{
					profileDimensions = profile.Dimensions as Dimensions;
					retList.AddRange(GetHoleDims(dimDictionay, profileDimensions, hole.DisplayName, hole.SystemName,
						holeDiameter, false, defaultCalculationType, modelOptions));
				}
			}

			return retList;
		}

		private static List<SEComputedDimTolInfo> GetHoleUserPatternDimensions(DimDictionay dimDictionay, PartDocument partDoc, UserDefinedPattern udPattern,
			ToolOptionValues.ETypeOfCalculation defaultCalculationType, ModelOptions modelOptions)
		{
			List<SEComputedDimTolInfo> retList = new List<SEComputedDimTolInfo>();
			RefPlane holePlane = null;
			Profiles profiles;
			// Set once a matching profile is used, so both loops stop after the first profile on
			// the pattern plane that has dimensions.
			bool found = false; // first hole only
			double holeDiameter = GetUserPattenHoleDiameter(udPattern);

			// A failing read leaves the plane null, which sends the pattern to the error-entry
			// branch.
			try
			{
				holePlane = udPattern.PatternPlane as RefPlane;
			}
			catch { }
			if (holePlane != null)
			{
				foreach (ProfileSet profileSet in partDoc.ProfileSets)
				{
					profiles = profileSet.Profiles;
					if (profiles != null)
					{
						foreach (Profile profile in profiles)
						{
							try
							{
								// Profiles whose plane or dimension access throws are skipped by
								// the empty catch.
								if (profile.Plane.Equals(holePlane) && profile.Dimensions != null)
								{
									Dimensions profileDimensions = profile.Dimensions as Dimensions;
									if (profileDimensions.Count > 0)
									{
										// The list is replaced, not appended, since only one
										// profile is used.
										retList = GetHoleDims(dimDictionay, profileDimensions, udPattern.DisplayName,
											udPattern.SystemName, holeDiameter, true, defaultCalculationType, modelOptions);
										found = true;
										break;
									}
								}
							}
							catch { }
						}
					}
					if (found)
						break;
				}
			}
			else
			{
				Logger.ErrorFormat("Error getting hole plane: {0}", udPattern.DisplayName);
				// Adds one placeholder entry so the pattern still appears, marked with
				// DimHoleError2.
				retList = GetHoleDimsErrorList(udPattern.DisplayName, udPattern.SystemName, holeDiameter, true,
					defaultCalculationType, modelOptions);
			}
			return retList;
		}

		/// <summary>
		/// Collects new entries for dimensions not yet in the dictionary and updates hole
		/// properties of existing ones; existing entries are changed in place and not returned.
		/// </summary>
		private static List<SEComputedDimTolInfo> GetHoleDims(DimDictionay dimDictionay, Dimensions dims, string holeName, string holeSysName, double holeDiameter, bool IsUserPattern,
			ToolOptionValues.ETypeOfCalculation defaultCalculationType, ModelOptions modelOptions)
		{
			List<SEComputedDimTolInfo> retList = new List<SEComputedDimTolInfo>();
			SEComputedDimTolInfo compDimTolInfo;
			int validDimCount = 0;
			bool holeInfoSet = false;

			for (int idx = 1; idx <= dims.Count; idx++)
			{
				Dimension dim = dims.Item(idx);

				if (!dimDictionay.ContainsKey(dim.SystemName))
				{
					// Only dimensions that are not constraints and have no formula become new
					// entries.
					if (!dim.Constraint &&
						dim.Formula == "")
					{
						compDimTolInfo = new SEComputedDimTolInfo(dim, modelOptions, holeSysName);

						if (holeDiameter > 0)
						{
							// With diameter 10 and dimensions 10 (toleranced), 25 and 10 (with
							// class): the first is added without error, 25 is skipped, and the
							// third is added with DimHoleError1.
							if (MathExt.EqualWithTolerance(dim.Value, holeDiameter, 1e-06))
							{
								// An empty message means the entry carries no hole error.
								string DuplAction = "";
								if (holeInfoSet)
								{
									if (compDimTolInfo.DimInfo.HasClass || compDimTolInfo.DimInfo.HasTolerance)
									{
										DuplAction = string.Format(modelOptions.DimHoleError1, holeName);
									}
								}

								compDimTolInfo.SetHoleProperties(dim, modelOptions, true, IsUserPattern, holeName, holeSysName, DuplAction);
								Logger.DebugFormat("Hole Dim {0}, Error={1}, CAM usable={2}",
									compDimTolInfo.DimInfo, compDimTolInfo.DimInfo.TolErrorMessage, compDimTolInfo.GetUsableForCAM(modelOptions.DimensionSelectOption));
								retList.Add(compDimTolInfo);

								validDimCount++;
								if (compDimTolInfo.DimInfo.HasClass || compDimTolInfo.DimInfo.HasTolerance)
									holeInfoSet = true;
							}
						}
						else
						{
							// When the diameter is unknown (0), every eligible dimension is added,
							// each marked with DimHoleError2.
							compDimTolInfo.SetHoleProperties(dim, modelOptions, true, IsUserPattern, holeName, holeSysName, string.Format(modelOptions.DimHoleError2, holeName));
							Logger.ErrorFormat("Hole Dim {0}, Error={1}",
							compDimTolInfo.DimInfo, compDimTolInfo.DimInfo.TolErrorMessage);
							retList.Add(compDimTolInfo);
							validDimCount++;
						}
					}
				}
				else
				{
					compDimTolInfo = dimDictionay[dim.SystemName];

					if (holeDiameter > 0)
					{
						// Existing entries are considered only if they carry a class or tolerance
						// and match the diameter; the first match gets no message, later ones get
						// DimHoleError1.
						if (compDimTolInfo.DimInfo.HasClass || compDimTolInfo.DimInfo.HasTolerance)
						{
							if (IsSameHoleDiameter(compDimTolInfo.DimCamAction, holeDiameter))
							{
								if (holeInfoSet)
								{
									compDimTolInfo.SetHoleProperties(dim, modelOptions, true, IsUserPattern, holeName, holeSysName, string.Format(modelOptions.DimHoleError1, holeName));
								}
								else
								{
									holeInfoSet = true;
									validDimCount++;
									compDimTolInfo.SetHoleProperties(dim, modelOptions, true, IsUserPattern, holeName, holeSysName, "");
								}
							}
							if (holeDiameter == 0 && !compDimTolInfo.HasError)
							{
								compDimTolInfo.SetHoleProperties(dim, modelOptions, true, IsUserPattern, holeName, holeSysName, string.Format(modelOptions.DimHoleError2, holeName));
							}
						}
					}
					else if ((((SEDimInfo)compDimTolInfo.DimInfo).DimType == DimTypeConstants.igDimTypeCircularDiameter) ||
						(((SEDimInfo)compDimTolInfo.DimInfo).DimType == DimTypeConstants.igDimTypeRadialDiameter))
					{
						compDimTolInfo.SetHoleProperties(dim, modelOptions, true, IsUserPattern, holeName, holeSysName, string.Format(modelOptions.DimHoleError2, holeName));
					}
				}
			}

			return retList;
		}

		/// <summary>
		/// Compares the nominal value when the dimension has one, otherwise the rounded calculated
		/// value, within 1e-06.
		/// </summary>
		private static bool IsSameHoleDiameter(CamDimAction dimCamAction, double holeDiameter)
		{
			bool result = false;

			if (dimCamAction.DimensionHasNominalValue)
			{
				result = MathExt.EqualWithTolerance(dimCamAction.DimNominalValue, holeDiameter, 1e-06);
			}
			else
			{
				result = MathExt.EqualWithTolerance(dimCamAction.CalcRoundedValue, holeDiameter, 1e-06);
			}

			return result;
		}

		private static List<SEComputedDimTolInfo> GetHoleDimsErrorList(string holeName, string holeSysName, double holeDiameter, bool IsUserPattern,
			ToolOptionValues.ETypeOfCalculation defaultCalculationType, ModelOptions modelOptions)
		{
			// The entry has no dimension, so its name and system name are set from the hole
			// feature.
			SEComputedDimTolInfo compDimTolInfo = new SEComputedDimTolInfo(null, modelOptions);
			compDimTolInfo.Name = holeName;
			compDimTolInfo.SystemName = holeSysName;
			compDimTolInfo.SetHoleProperties(null, modelOptions, true, IsUserPattern, holeName, holeSysName, string.Format(modelOptions.DimHoleError2, holeName));
			return new List<SEComputedDimTolInfo>{ compDimTolInfo };
		}
	}
}
