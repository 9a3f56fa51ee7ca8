using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using Microsoft.VisualBasic;
using SolidEdgeFramework_VALRETIA;

namespace VALRETIA.SolidEdge
{
    /// <summary>
    /// The custom properties of a document whose names start with NamePrefix (e.g. texts a title block shows): the
    /// names given and returned are without the prefix.
    /// </summary>
    public class DocumentProperties
    {
        private const string CUSTOM_SET = "Custom";
        private readonly SolidEdgeDocument _document;

        public DocumentProperties(SolidEdgeDocument document)
        {
            _document = document;
        }

        public string NamePrefix { get; set; } = "";

        /// <summary>The names of the custom properties with the prefix, without it.</summary>
        public List<string> GetCustomPropertyNames()
        {
            return Custom().Cast<Property>().Select(p => p.Name).Where(n => n.StartsWith(NamePrefix, StringComparison.Ordinal))
                .Select(n => n.Substring(NamePrefix.Length)).ToList();
        }

        /// <summary>The value as text, "" when there is no such property.</summary>
        public string ReadProperty(string name)
        {
            object value = Find(name)?.Value;
            return value == null ? "" : Convert.ToString(value, CultureInfo.InvariantCulture);
        }

        public void WriteProperty(string name, string value)
        {
            Property property = Find(name);
            if (property != null)
                property.Value = value;
            else
                Custom().Add(NamePrefix + name, value);
        }

        public void DeleteProperty(string name)
        {
            Find(name)?.Delete();
        }

        private Property Find(string name)
        {
            return Custom().Cast<Property>().FirstOrDefault(p => p.Name == NamePrefix + name);
        }

        private Properties Custom()
        {
            var sets = (PropertySets)Interaction.CallByName(_document, "Properties", CallType.Get);
            return sets.Item(CUSTOM_SET);
        }
    }
}
