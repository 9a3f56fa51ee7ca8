/*
 * Writes the user's comment on the CAM model into the CAM part's "Custom" property set under
 * PROP_COMMENT. It adds the property when the set lacks it and overwrites it otherwise. Any
 * failure is logged and returned as false.
 */
using System;
using System.Linq;
using SolidEdgeFramework_VALRETIA;
using SolidEdgePart_VALRETIA;

namespace VALRETIA.SETool.CamModeler.CAM
{
    internal partial class CamFileHandler
    {
        internal const string PROP_COMMENT = "CAM Comment";

        /// <summary>Writes the CAM model's information (the user's comment) into the custom properties of the CAM file.</summary>
        private bool SetProperties(PartDocument newPart)
        {
            try
            {
                Properties custom = ((PropertySets)newPart.Properties).Item("Custom");
                Property comment = custom.Cast<Property>().FirstOrDefault(p => p.Name == PROP_COMMENT);
                // A null Comment is written as an empty text, so the property always gets a
                // string.
                if (comment == null)
                    custom.Add(PROP_COMMENT, FileInfos.Comment ?? "");
                else
                    comment.Value = FileInfos.Comment ?? "";
                return true;
            }
            catch (Exception ex)
            {
                _logger.Error("Cannot set the custom properties", ex);
                return false;
            }
        }
    }
}
