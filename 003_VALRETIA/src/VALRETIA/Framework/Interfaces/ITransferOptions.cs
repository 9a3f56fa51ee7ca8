using System.Collections.Generic;
using System.Xml.Serialization;

namespace VALRETIA.Framework.Interfaces
{
    /// <summary>
    /// What a transfer (an export of elements and their structure) reads: the fields of an element record
    /// (ElementFields), of a structure line (StructureFields) and the fields that identify an element (IDFields:
    /// identifier, then the optional revision). Each field names its source (SourceElement.SourceName), the type of
    /// its value (SourceType) and how the value is written (TargetFormat, SourceDefault).
    /// </summary>
    public interface ITransferOptions
    {
        /// <summary>Elements of one identifier with different revisions are kept apart.</summary>
        bool AllowMultipleRevisions { get; set; }
        List<TransferField> ElementFields { get; set; }
        List<TransferField> StructureFields { get; set; }
        /// <summary>Built by InitLists: the identifier field, then the revision field when there is one.</summary>
        List<TransferField> IDFields { get; }

        /// <summary>Checks and completes every field against the valid source elements and types; "" when all are valid,
        /// else the error.</summary>
        string InitLists(List<string> ValidNodeElements, List<string> ValidBOMElements, List<string> ValidSourceTypes);

        /// <summary>Where a value comes from: the source element (e.g. PROP), its name in it and the value's type.</summary>
        public class SourceField
        {
            public string SourceElement { get; set; } = "";
            public string SourceName { get; set; } = "";
            public string SourceType { get; set; } = "";
        }

        /// <summary>A field of the output: its title (Name), its source and the format of its value.</summary>
        public class TransferField : SourceField
        {
            public TransferField()
            {
            }

            /// <summary>A field of that source; a TransferField is copied whole.</summary>
            public TransferField(SourceField source)
            {
                SourceElement = source.SourceElement;
                SourceName = source.SourceName;
                SourceType = source.SourceType;
                if (source is TransferField field)
                {
                    Name = field.Name;
                    FieldID = field.FieldID;
                    TargetFormat = field.TargetFormat;
                    SourceDefault = field.SourceDefault;
                    Translator = field.Translator;
                }
            }

            /// <summary>The field's title (header, field titles).</summary>
            public string Name { get; set; } = "";
            /// <summary>The field's place in its list.</summary>
            public int FieldID { get; set; }
            /// <summary>The format of the value (a composite format, a number or date format, a translation "A=1;B=2").</summary>
            public string TargetFormat { get; set; } = "";
            /// <summary>The value written when the source has none.</summary>
            public string SourceDefault { get; set; } = "";
            /// <summary>The source name, "" for none.</summary>
            public string SourceNameString => SourceName ?? "";
            /// <summary>The translations of a TRANSLATE field, built from TargetFormat.</summary>
            [XmlIgnore]
            public Dictionary<string, string> Translator { get; set; }

            public override string ToString() => $"{Name} = {SourceElement}.{SourceName} ({SourceType}, '{TargetFormat}', default '{SourceDefault}')";
        }

        /// <summary>The value of a field read for one element or line: as read (InValue) and as written (OutValue).</summary>
        public class TransferFieldData
        {
            public int FieldID { get; set; }
            public string InValue { get; set; } = "";
            public string OutValue { get; set; } = "";
        }

        /// <summary>An element of the transfer: its identifier and revision, and whether it has a structure (BOM).</summary>
        public class TransferElement
        {
            public string ID { get; set; } = "";
            public string Rev { get; set; } = "";
            public bool HasBom { get; set; }
            /// <summary>The element's key among the elements of a transfer (its output file): its identifier.</summary>
            public string Key => ID;
        }
    }
}
