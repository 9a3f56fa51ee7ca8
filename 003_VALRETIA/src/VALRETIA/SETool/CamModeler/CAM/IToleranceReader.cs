/*
 * Reads tolerances from a document into a string-keyed dictionary, starting from a given
 * dictionary and reporting problems through user messages.
 */
using System.Collections.Generic;
using VALRETIA.SETool.Common;
using SolidEdgeFramework_VALRETIA;

namespace VALRETIA.SETool.CamModeler.CAM
{
    interface IToleranceReader
    {
        Dictionary<string, ITolerance> Tolerances { get; }
        Dictionary<string, ITolerance> ReadTolerances(Dictionary<string, ITolerance> tolerances, SolidEdgeDocument seDocument, Messages userMessages);
    }
}
