// The stand-in Solid Edge program (the host CAD system is not rebuilt). Started as
//   mono SolidEdge.exe [add-in.dll] [document ...]
// it connects the add-in (default: ToolsAddin.dll beside it) as Solid Edge does, opens the documents and shows
// a window with the add-in's buttons; closing the window disconnects the add-in.
using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;

namespace SolidEdge.StandIn
{
    internal static class Program
    {
        [STAThread]
        private static int Main(string[] args)
        {
            string folder = AppDomain.CurrentDomain.BaseDirectory;
            string addIn = args.FirstOrDefault(a => a.EndsWith(".dll", StringComparison.OrdinalIgnoreCase))
                           ?? Path.Combine(folder, "ToolsAddin.dll");
            System.Windows.Forms.Application.EnableVisualStyles();

            var app = new StandInApplication { Visible = true };
            StandInAddInHost host = StandInAddInHost.Connect(app, Path.GetFullPath(addIn));
            foreach (string doc in args.Where(a => !a.EndsWith(".dll", StringComparison.OrdinalIgnoreCase)))
                app.Documents.Open(Path.GetFullPath(doc));

            var window = new MainWindow(host);
            app.HWnd = unchecked((int)window.Handle.ToInt64());
            System.Windows.Forms.Application.Run(window);
            host.Disconnect();
            app.Quit();
            return 0;
        }
    }
}
