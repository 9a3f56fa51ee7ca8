using System.Runtime.InteropServices;
using Microsoft.VisualBasic;
using SolidEdgeFramework_VALRETIA;

namespace VALRETIA.SolidEdge.Basic
{
    /// <summary>Reaching the Solid Edge application from a program of its own.</summary>
    public static class SolidEdgeHelper
    {
        public const string ProgId = "SolidEdge.Application";

        /// <summary>The Solid Edge that runs already; throws when none runs.</summary>
        public static Application Connect()
        {
            return (Application)Marshal.GetActiveObject(ProgId);
        }

        /// <summary>Starts a new Solid Edge.</summary>
        public static Application Start()
        {
            return (Application)Interaction.CreateObject(ProgId);
        }
    }
}
