// Stand-in for the mouse of a Solid Edge command (the host is not rebuilt): the command sets what it locates
// (LocateMode, the locate filter), and a click in Solid Edge's window raises MouseClick with the element under the
// cursor when the filter lets it be located (filter 34: dimensions; no filter: any element), else with null.
using System.Collections.Generic;
using SolidEdgeFramework_VALRETIA;

namespace SolidEdge.StandIn
{
    public class StandInMouse : Mouse
    {
        /// <summary>The locate filter of dimensions.</summary>
        public const int LocateDimensions = 34;

        private readonly List<int> _filter = new List<int>();

        public bool EnabledMove { get; set; } = true;
        public bool EnabledDrag { get; set; } = true;
        public int WindowTypes { get; set; }
        public int LocateMode { get; set; }

        public event ISEMouseEvents_MouseClickEventHandler MouseClick;

        public void ClearLocateFilter() => _filter.Clear();

        public void AddToLocateFilter(int Filter) => _filter.Add(Filter);

        /// <summary>A click (button 1 left, 2 right; shift 1 Shift, 2 Ctrl, 4 Alt) on element, or on empty space (null).</summary>
        public void Click(short button, short shift, object element)
        {
            bool located = element != null && (_filter.Count == 0
                || (_filter.Contains(LocateDimensions) && element is SolidEdgeFrameworkSupport_VALRETIA.Dimension));
            MouseClick?.Invoke(button, shift, 0, 0, 0, null, 0, located ? element : null);
        }
    }
}
