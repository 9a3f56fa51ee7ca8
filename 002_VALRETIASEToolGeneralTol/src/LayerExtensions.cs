/*
 * Case-insensitive name lookup over a Layers collection: one method returns the first matching
 * layer, the other only reports whether a match exists.
 */
using System;

using SolidEdgeFramework_VALRETIA;
using VALRETIA.CAD;

namespace VALRETIA.SETool.GeneralTol
{
    internal static class LayerExtensions 
    {
        public static Layer LookupByName (this Layers layers, string name)
        {
            // A null collection yields null, and ContainsName yields false, instead of throwing.
            if (layers == null) return null;
            // Items are indexed from 1 to Count inclusive; names compare case-insensitively under
            // the invariant culture, so the first layer matching in any casing wins.
            for (int i = 1; i <= layers.Count; i++)
            {
                if (layers.Item(i).Name.Equals(name, StringComparison.InvariantCultureIgnoreCase))
                {
                    return layers.Item(i);
                }
            }
            return null;
        }

        public static bool ContainsName(this Layers layers, string name)
        {
            if (layers == null) return false;
            for (int i = 1; i <= layers.Count; i++)
            {
                if (layers.Item(i).Name.Equals(name, StringComparison.InvariantCultureIgnoreCase))
                {
                    return true;
                }
            }
            return false;
        }
    }
}
