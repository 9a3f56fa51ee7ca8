/*
 * Keeps one Solid Edge highlight set on the active document, drawn in the application's first
 * highlight-set color, and can briefly show a hidden PMI dimension while it is highlighted.
 * InitHighlight must run first to create or reuse the set. AddHighlight then adds an object and
 * redraws, or clears the set when given null. HideHighlight and DeleteHighlight both empty the set
 * and hide again the dimension that AddHighlight revealed; DeleteHighlight also deletes and
 * releases the set. _lastPMIDim and _pmiHide carry the revealed dimension between these calls.
 */
using SolidEdgeFramework_VALRETIA;
using SolidEdgeFrameworkSupport_VALRETIA;

using VALRETIA.ToolsBase;

namespace VALRETIA.SETool.CamModeler
{
    class SEHighlight
    {
        internal HighlightSet oHighlight1 { get; private set; }

        SolidEdgeFrameworkSupport_VALRETIA.Dimension _lastPMIDim;
        bool _pmiHide;

        public SEHighlight()
        { 
        }

        internal int HighlightColor1 ;

        internal void InitHighlight(SolidEdgeFramework_VALRETIA.Application oAppl)
        {
            object o = null;

            oAppl.GetGlobalParameter(ApplicationGlobalConstants.seApplicationGlobalHighlightSetColor1, ref o);

            // The color is read again on every call, so re-initializing picks up a changed
            // setting.
            HighlightColor1 = (int)o;

            SolidEdgeDocument oDoc = null;
            HighlightSets oHighlightSets = null;

            if (oHighlight1 == null)
            {
                try
                {
                    oDoc = (SolidEdgeDocument)oAppl.ActiveDocument;

                    oHighlightSets = oDoc.HighlightSets;

                    // The document's first existing set is reused and emptied rather than adding a
                    // further set.
                    if (oHighlightSets.Count == 0)
                    { oHighlight1 = oHighlightSets.Add(); } //First
                    else
                    {
                        oHighlight1 = oHighlightSets.Item(1);

                        oHighlight1.RemoveAll();
                    }

                    oHighlight1.Color = HighlightColor1;
                }
                catch { }

                finally 
                {
                    // The collection and document references are released whether or not setup
                    // succeeded; only oHighlight1 is kept.
                    ToolBaseFunctions.ReleaseCOM(oHighlightSets);
                    ToolBaseFunctions.ReleaseCOM(oDoc);
                }
            }
            else
            {
                // An existing set is deleted and released, then the method recurses once; with
                // oHighlight1 now null the second call takes the first branch and stops.
                try { oHighlight1.Delete(); }
                catch { }

                ToolBaseFunctions.ReleaseCOM(oHighlight1);
                oHighlight1 = null;
                InitHighlight(oAppl);
            }
        }

        internal void AddHighlight(SolidEdgeFrameworkSupport_VALRETIA.Dimension thisDim, bool CheckVisiblity)
        {
            if (CheckVisiblity)
            {
                // The stored dimension is replaced only when CheckVisiblity is true. A hidden
                // dimension is remembered and shown so its highlight can be seen; a visible one
                // clears the stored dimension.
                _pmiHide = thisDim.HidePMI;
                if (_pmiHide)
                {
                    _lastPMIDim = thisDim;
                    _lastPMIDim.HidePMI = false;
                }
                else
                { _lastPMIDim = null; }
            }

            AddHighlight((object)thisDim);
        }
 
        internal void AddHighlight(object oObject)
        {
            // A null object means "clear the set" instead of "add". COM failures are swallowed,
            // including a null oHighlight1 before InitHighlight has run.
            if (oObject != null)
            {
                try
                {
                    oHighlight1.AddItem(oObject);
                    oHighlight1.Draw();
                }
                catch { }
            }
            else
            {
                try
                {
                    if (oHighlight1.Count > 0)
                    { oHighlight1.RemoveAll(); }
                }
                catch { }
            }
        }

        internal void HideHighlight()
        {

            if (oHighlight1 != null)
            {             
                // HidePMI is restored once on the dimension AddHighlight revealed, and the
                // reference is then dropped.
                if (_lastPMIDim != null && _pmiHide)
                { 
                    _lastPMIDim.HidePMI = true;
                    _lastPMIDim = null;
                }

                try
                {
                    oHighlight1.RemoveAll();
                    oHighlight1.Draw();
                }
                catch { }
            }
        }

        internal void DeleteHighlight()
        {

            if (oHighlight1 != null)
            {
                if (_lastPMIDim != null && _pmiHide)
                {
                    _lastPMIDim.HidePMI = true;
                    _lastPMIDim = null;
                }


                // All four steps share one try block, so a failure in Delete also skips
                // ReleaseCOM.
                try
                {
                    oHighlight1.RemoveAll();
                    oHighlight1.Draw();
                    oHighlight1.Delete();
                    ToolBaseFunctions.ReleaseCOM(oHighlight1);
                }
                catch { }
            }

            // The field is cleared even after a failure, so the next InitHighlight always builds
            // the set again.
            oHighlight1 = null;
        }
    }
}
