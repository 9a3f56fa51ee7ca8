using System;
using System.Collections.Generic;
using SolidEdgeFramework_VALRETIA;

namespace VALRETIA.SolidEdge.Basic
{
    /// <summary>A document's standard properties (document inspector) by their numbers, read from its property sets.</summary>
    public static class SEProperties
    {
        /// <summary>Each number's property set and property name.</summary>
        private static readonly Dictionary<int, string[]> PropertyById = new Dictionary<int, string[]>
        {
            { 0, new[] { "DocumentSummaryInformation", "Category" } },
            { 1, new[] { "DocumentSummaryInformation", "Manager" } },
            { 2, new[] { "DocumentSummaryInformation", "Company" } },
            { 4, new[] { "ExtendedSummaryInformation", "Status" } },
            { 5, new[] { "ExtendedSummaryInformation", "Username" } },
            { 7, new[] { "ExtendedSummaryInformation", "DocumentID" } },
            { 8, new[] { "ExtendedSummaryInformation", "Hardware" } },
            { 9, new[] { "MechanicalModeling", "Material" } },
            { 10, new[] { "ProjectInformation", "Document Number" } },
            { 11, new[] { "ProjectInformation", "Revision" } },
            { 12, new[] { "ProjectInformation", "Project Name" } },
            { 13, new[] { "SummaryInformation", "Title" } },
            { 14, new[] { "SummaryInformation", "Subject" } },
            { 15, new[] { "SummaryInformation", "Author" } },
            { 16, new[] { "SummaryInformation", "Keywords" } },
            { 17, new[] { "SummaryInformation", "Comments" } },
            { 19, new[] { "SummaryInformation", "Last Author" } },
            { 20, new[] { "SummaryInformation", "Creation Date" } },
        };

        /// <summary>
        /// The text of the document's property number id, "" when the document does not have it; resolution gets the
        /// property's place ("set/name"). Throws for a number that names no property.
        /// </summary>
        public static string GetDocPropertyByID(SolidEdgeDocument doc, int id, ref string resolution)
        {
            if (!PropertyById.TryGetValue(id, out string[] property)) throw new ArgumentOutOfRangeException(nameof(id), id, "No document property");
            resolution = property[0] + "/" + property[1];
            try
            {
                object value = ((PropertySets)doc.Properties).Item(property[0]).Item(property[1]).Value;
                return Convert.ToString(value) ?? "";
            }
            catch (Exception)
            {
                return "";
            }
        }
    }
}
