/*
 * Adds a Sheet extension that lazily yields each DrawingView in sheet.DrawingViews as a typed
 * sequence.
 */
using System.Collections.Generic;
using SolidEdgeDraft_VALRETIA;

namespace VALRETIA.SETool.GeneralTol
{
    internal static class SheetExtensions
    {
        internal static IEnumerable<DrawingView> EnumerateDrawingViews(this Sheet sheet)
        {
            foreach(DrawingView drawingView in sheet.DrawingViews)
                yield return drawingView;
        }
    }
}
