// Stand-in for how Solid Edge loads, connects and drives an add-in (the host is not rebuilt): used by
// the stand-in program's window and by tests.
using System;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using SolidEdgeFramework_VALRETIA;

namespace SolidEdge.StandIn
{
    public class StandInAddInHost
    {
        private StandInAddInHost(StandInApplication app, ISolidEdgeAddIn addInObject, StandInAddIn addIn)
        {
            Application = app;
            AddInObject = addInObject;
            AddIn = addIn;
        }

        public StandInApplication Application { get; }
        public ISolidEdgeAddIn AddInObject { get; }
        public StandInAddIn AddIn { get; }

        /// <summary>
        /// Loads the add-in DLL, creates its COM-visible add-in class and connects it as Solid Edge does:
        /// OnConnection, then OnConnectToEnvironment for each environment with firstTime set.
        /// </summary>
        public static StandInAddInHost Connect(StandInApplication app, string addInDll)
        {
            Type type = Assembly.LoadFrom(addInDll).GetExportedTypes().First(t => t.IsClass && !t.IsAbstract
                && typeof(ISolidEdgeAddIn).IsAssignableFrom(t) && t.GetCustomAttribute<ComVisibleAttribute>()?.Value == true);
            var addInObject = (ISolidEdgeAddIn)Activator.CreateInstance(type);
            var host = new StandInAddInHost(app, addInObject, new StandInAddIn(app, type.GUID));
            addInObject.OnConnection(app, SeConnectMode.seConnectAtStartup, host.AddIn);
            foreach (StandInEnvironment env in app.Environments)
                addInObject.OnConnectToEnvironment(env.CATID, env, true);
            return host;
        }

        public void Disconnect() => AddInObject.OnDisconnection(SeDisconnectMode.seDisconnectAtShutdown);

        /// <summary>The add-in's buttons in the active environment.</summary>
        public StandInCommandBarButton[] ActiveButtons()
        {
            var env = ((StandInEnvironments)Application.Environments).Find(Application.ActiveEnvironment);
            return env.Buttons.Where(b => b.AddIn == AddIn).ToArray();
        }

        /// <summary>Asks the add-in for a command's state; true when it is enabled. Text changes come back in text.</summary>
        public bool UpdateCommand(int commandId, out string text)
        {
            int flags = 0, bitmap = 0;
            text = "";
            AddIn.CommandSink.OnCommandUpdateUI(commandId, ref flags, ref text, ref bitmap);
            return (flags & 1) != 0;
        }

        public void RunCommand(int commandId) => AddIn.CommandSink.OnCommand(commandId);

        public string OnLineHelp(int commandId)
        {
            string url = "";
            AddIn.CommandSink.OnCommandOnLineHelp(0, commandId, ref url);
            return url;
        }
    }
}
