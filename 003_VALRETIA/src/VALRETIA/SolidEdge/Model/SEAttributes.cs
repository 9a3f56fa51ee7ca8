/*
 * Reads and writes named values in one named attribute set of a Solid Edge object, reached
 * late-bound through the object's AttributeSets property. Every call finds the set by name and
 * then the attribute by name, each with a linear scan and exact, case-sensitive matching. Reads
 * return "" or 0.0 when the set or the attribute is missing. Writes create both as needed, so a
 * set does not have to be created first.
 */
using System;
using System.Globalization;
using System.Linq;
using Microsoft.VisualBasic;
using SolidEdgeFramework_VALRETIA;

namespace VALRETIA.SolidEdge.Model
{
    /// <summary>Values kept in the attribute set AttributeListName of a Solid Edge object (dimension, hole data,
    /// model, ...), reached through the object's AttributeSets.</summary>
    public class SEAttributes
    {
        /// <summary>
        /// Set this before any call, because every lookup except DeleteAttributeSetByName uses it.
        /// </summary>
        public string AttributeListName { get; set; } = "";

        /// <summary>The number of attributes in the set, 0 when the object has no such set.</summary>
        public int get_AttributesCount(object element)
        {
            return FindSet(element, AttributeListName)?.Count ?? 0;
        }

        /// <summary>The value as text, "" when there is none.</summary>
        public string GetAttributeByName(object element, string name)
        {
            object value = FindAttribute(element, name)?.Value;
            return value == null ? "" : Convert.ToString(value, CultureInfo.InvariantCulture);
        }

        public double GetDoubleValue(object element, string name)
        {
            object value = FindAttribute(element, name)?.Value;
            return value == null || value as string == "" ? 0.0 : Convert.ToDouble(value, CultureInfo.InvariantCulture);
        }

        public void SetAttributeByName(object element, string name, string value)
        {
            SetValue(element, name, value);
        }

        /// <summary>
        /// Stores the double itself, not its text.
        /// </summary>
        public void SetAttributeByName(object element, string name, double value)
        {
            SetValue(element, name, value);
        }

        /// <summary>Adds the set AttributeListName to the object unless it has it.</summary>
        public void CreateAttrSet(object element)
        {
            if (FindSet(element, AttributeListName) == null)
                Sets(element).Add(AttributeListName);
        }

        /// <summary>Removes the attribute from the set AttributeListName, if it is there.</summary>
        public void DeleteAttributeByName(object element, string name)
        {
            AttributeSet set = FindSet(element, AttributeListName);
            // Remove is called only after the attribute is found, so a missing set or a missing
            // name does nothing.
            if (set != null && FindAttribute(set, name) != null)
                set.Remove(name);
        }

        /// <summary>
        /// Works on whatever set is named setName, not only on AttributeListName.
        /// </summary>
        public void DeleteAttributeSetByName(object element, string setName)
        {
            if (FindSet(element, setName) != null)
                Sets(element).Remove(setName);
        }

        private void SetValue(object element, string name, object value)
        {
            // Creates the set and then the attribute when they are missing, then writes the value
            // in every case.
            AttributeSet set = FindSet(element, AttributeListName) ?? Sets(element).Add(AttributeListName);
            SolidEdgeFramework_VALRETIA.Attribute attribute = FindAttribute(set, name) ?? set.Add(name);
            attribute.Value = value;
        }

        private static AttributeSets Sets(object element)
        {
            // Late binding lets this work on any object that has an AttributeSets property: a
            // dimension, hole data or a model alike.
            return (AttributeSets)Interaction.CallByName(element, "AttributeSets", CallType.Get);
        }

        private static AttributeSet FindSet(object element, string setName)
        {
            return Sets(element).Cast<AttributeSet>().FirstOrDefault(s => s.SetName == setName);
        }

        private SolidEdgeFramework_VALRETIA.Attribute FindAttribute(object element, string name)
        {
            AttributeSet set = FindSet(element, AttributeListName);
            return set == null ? null : FindAttribute(set, name);
        }

        private static SolidEdgeFramework_VALRETIA.Attribute FindAttribute(AttributeSet set, string name)
        {
            return set.Cast<SolidEdgeFramework_VALRETIA.Attribute>().FirstOrDefault(a => a.Name == name);
        }
    }
}
