// Stand-in for the add-in object Solid Edge hands to an add-in (the host is not rebuilt): ribbon info,
// command bar buttons, and the connection point through which the add-in's command sink is advised.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices.ComTypes;
using SolidEdgeFramework_VALRETIA;

namespace SolidEdge.StandIn
{
    public class StandInAddIn : AddIn, ISEAddInEx, IConnectionPointContainer
    {
        private readonly StandInApplication _app;
        private readonly CommandConnectionPoint _commandPoint;

        public StandInAddIn(StandInApplication app, Guid guid)
        {
            _app = app;
            GUID = guid.ToString("B").ToUpperInvariant();
            _commandPoint = new CommandConnectionPoint(this);
        }

        public object Application => _app;
        public string Description { get; set; }
        public int GuiVersion { get; set; }
        public string GUID { get; }

        /// <summary>Ribbon tab name per environment CATID, as SetAddInInfo gave it.</summary>
        public Dictionary<string, string> Categories { get; } = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
        /// <summary>Command text ("name\ncaption\nstatus text\ntooltip") by command id.</summary>
        public Dictionary<int, string> CommandNames { get; } = new Dictionary<int, string>();

        /// <summary>The advised ISEAddInEventsEx sink, or null.</summary>
        public ISEAddInEventsEx CommandSink => _commandPoint.Sink;

        public void SetAddInInfo(int InstanceHandle, string EnvironmentCatID, string CategoryName, int IDColorBitmapMedium,
            int IDColorBitmapLarge, int IDMonochromeBitmapMedium, int IDMonochromeBitmapLarge, int NumberOfCommands,
            ref Array CommandNames, ref Array CommandIDs)
        {
            Categories[EnvironmentCatID] = CategoryName;
            for (int i = 0; i < NumberOfCommands; i++)
                this.CommandNames[Convert.ToInt32(CommandIDs.GetValue(i))] = Convert.ToString(CommandNames.GetValue(i));
        }

        public CommandBarButton AddCommandBarButton(string EnvironmentCatID, string CommandBarName, int CommandID)
        {
            var env = (StandInEnvironment)_app.Environments.Item(EnvironmentCatID);
            var button = new StandInCommandBarButton(this, CommandBarName, CommandID);
            env.Buttons.Add(button);
            return button;
        }

        /// <summary>The part of a command's text at position (0 name, 1 caption, 2 status text, 3 tooltip).</summary>
        public string CommandText(int commandId, int part)
        {
            if (!CommandNames.TryGetValue(commandId, out string text)) return "";
            string[] parts = text.Split('\n');
            return part < parts.Length ? parts[part] : "";
        }

        public void EnumConnectionPoints(out IEnumConnectionPoints ppEnum) => throw new NotSupportedException();

        public void FindConnectionPoint(ref Guid riid, out IConnectionPoint ppCP)
        {
            // Any interface other than ISEAddInEventsEx gives a null connection point in this
            // stub, whereas a COM connection point container fails with CONNECT_E_NOCONNECTION,
            // which .NET callers see as a COMException.
            ppCP = riid == typeof(ISEAddInEventsEx).GUID ? _commandPoint : null;
        }

        private class CommandConnectionPoint : IConnectionPoint
        {
            private readonly StandInAddIn _owner;
            private readonly Dictionary<int, ISEAddInEventsEx> _sinks = new Dictionary<int, ISEAddInEventsEx>();
            private int _nextCookie = 1;

            public CommandConnectionPoint(StandInAddIn owner) => _owner = owner;

            public ISEAddInEventsEx Sink => _sinks.Values.FirstOrDefault();

            public void Advise(object pUnkSink, out int pdwCookie)
            {
                pdwCookie = _nextCookie++;
                _sinks.Add(pdwCookie, (ISEAddInEventsEx)pUnkSink);
            }

            /// <summary>
            /// An unknown cookie is silently ignored here, whereas COM's IConnectionPoint.Unadvise
            /// reports CONNECT_E_NOCONNECTION for it.
            /// </summary>
            public void Unadvise(int dwCookie) => _sinks.Remove(dwCookie);

            public void GetConnectionInterface(out Guid pIID) => pIID = typeof(ISEAddInEventsEx).GUID;

            public void GetConnectionPointContainer(out IConnectionPointContainer ppCPC) => ppCPC = _owner;

            public void EnumConnections(out IEnumConnections ppEnum) => throw new NotSupportedException();
        }
    }
}
