// Stand-in for Solid Edge's open documents (the host is not rebuilt): opening a file makes it the active
// document, switches the environment and raises the document events.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using SolidEdgeFramework_VALRETIA;

namespace SolidEdge.StandIn
{
    public class StandInDocuments : Documents
    {
        private readonly StandInApplication _app;
        private readonly List<StandInDocument> _docs = new List<StandInDocument>();
        /// <summary>Documents loaded as components of assemblies or models of drafts, not opened in a window.</summary>
        private readonly Dictionary<string, StandInDocument> _components = new Dictionary<string, StandInDocument>(StringComparer.OrdinalIgnoreCase);

        internal StandInDocuments(StandInApplication app) => _app = app;

        public StandInDocument Active { get; private set; }
        public int Count => _docs.Count;

        /// <summary>By 1-based index, by name or by full name.</summary>
        public object Item(object Index)
        {
            if (Index is int i) return _docs[i - 1];
            string key = Convert.ToString(Index);
            return _docs.FirstOrDefault(d => string.Equals(d.FullName, key, StringComparison.OrdinalIgnoreCase)
                                          || string.Equals(d.Name, key, StringComparison.OrdinalIgnoreCase))
                   ?? throw new ArgumentException("Document not open: " + key);
        }

        public object Open(string Filename, object DocRelationAutoServer = null, object AltPath = null,
            object RecognizeFeaturesIfPartTemplate = null, object RevisionRuleOption = null,
            object StopFileOpenIfRevisionRuleNotApplicable = null)
        {
            string full = Path.GetFullPath(StandInDocument.LocalPath(Filename));
            StandInDocument doc = _docs.FirstOrDefault(d => string.Equals(d.FullName, full, StringComparison.OrdinalIgnoreCase));
            if (doc == null)
            {
                doc = (_components.TryGetValue(full, out StandInDocument loaded) ? loaded : null) ?? StandInDocument.Load(_app, full);
                _docs.Add(doc);
                _app.Events.RaiseAfterDocumentOpen(doc);
            }
            Activate(doc);
            return doc;
        }

        /// <summary>A document loaded without a window (the one open or loaded before, if any); the active document stays.</summary>
        public object OpenInBackground(string Filename) =>
            LoadComponent(Filename) ?? throw new FileNotFoundException("No such document: " + Filename, Filename);

        /// <summary>A component's or a linked model's document: the open one, the one loaded before, or the file loaded
        /// now without opening a window; null when the file does not exist.</summary>
        internal StandInDocument LoadComponent(string fullName)
        {
            string full = Path.GetFullPath(StandInDocument.LocalPath(fullName));
            StandInDocument doc = _docs.FirstOrDefault(d => string.Equals(d.FullName, full, StringComparison.OrdinalIgnoreCase));
            if (doc != null || _components.TryGetValue(full, out doc)) return doc;
            if (!File.Exists(full)) return null;
            return _components[full] = StandInDocument.Load(_app, full);
        }

        internal void Activate(StandInDocument doc)
        {
            if (Active == doc) return;
            Active = doc;
            _app.ActivateEnvironmentFor(doc);
            _app.Events.RaiseAfterActiveDocumentChange(doc);
        }

        internal void Remove(StandInDocument doc)
        {
            _docs.Remove(doc);
            if (Active == doc) Activate(_docs.LastOrDefault());
        }

        public void Close() => CloseAll();

        internal void CloseAll()
        {
            foreach (var doc in _docs.ToArray()) doc.Close(false);
        }

        public IEnumerator GetEnumerator() => _docs.GetEnumerator();
    }
}
