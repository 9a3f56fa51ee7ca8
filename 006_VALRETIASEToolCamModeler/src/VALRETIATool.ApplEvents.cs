/*
 * Attaches the tool's handlers to Solid Edge application events and detaches them again: document
 * save (before and after), active document change, document open, and command run (before and
 * after). While _EdgeAppEvents is null, both methods return without doing anything.
 */
using SolidEdgeFramework_VALRETIA;

namespace VALRETIA.SETool.CamModeler
{
    public partial class VALRETIATool
    {
        /// <summary>Hooks the tool's handlers to Solid Edge's application events.</summary>
        private void RegisterApplEvents()
        {
            if (_EdgeAppEvents == null) return;
            // If this runs twice without UnregisterApplEvents in between, each handler is added
            // twice and then runs twice per event.
            _EdgeAppEvents.BeforeDocumentSave += EdgeAppEvents_BeforeDocumentSave;
            _EdgeAppEvents.AfterDocumentSave += EdgeAppEvents_AfterDocumentSave;
            _EdgeAppEvents.AfterActiveDocumentChange += EdgeAppEvents_AfterActiveDocumentChange;
            _EdgeAppEvents.AfterDocumentOpen += EdgeAppEvents_AfterDocumentOpen;
            _EdgeAppEvents.BeforeCommandRun += EdgeAppEvents_BeforeCommandRun;
            _EdgeAppEvents.AfterCommandRun += EdgeAppEvents_AfterCommandRun;
        }

        /// <summary>
        /// Removes the same six handlers that RegisterApplEvents adds. A handler added there but
        /// not removed here would keep receiving Solid Edge events after this point.
        /// </summary>
        private void UnregisterApplEvents()
        {
            if (_EdgeAppEvents == null) return;
            _EdgeAppEvents.BeforeDocumentSave -= EdgeAppEvents_BeforeDocumentSave;
            _EdgeAppEvents.AfterDocumentSave -= EdgeAppEvents_AfterDocumentSave;
            _EdgeAppEvents.AfterActiveDocumentChange -= EdgeAppEvents_AfterActiveDocumentChange;
            _EdgeAppEvents.AfterDocumentOpen -= EdgeAppEvents_AfterDocumentOpen;
            _EdgeAppEvents.BeforeCommandRun -= EdgeAppEvents_BeforeCommandRun;
            _EdgeAppEvents.AfterCommandRun -= EdgeAppEvents_AfterCommandRun;
        }
    }
}
