/*
 * Command-line entry point. It parses and validates the arguments, attaches to or starts Solid
 * Edge, checks its major version, runs one CAMGenerator pass and then quits Solid Edge. Results go
 * out through Environment.ExitCode: 1 for argument or parse errors and for a part that cannot be
 * opened (set inside CAMGenerator), 2 when Solid Edge could not be started or closed, and 3 for an
 * unsupported version. A Solid Edge instance that already has documents open is left alone, and
 * the run stops.
 */
using System;
using System.Collections.Generic;

using SolidEdgeFramework_VALRETIA;
using SolidEdgePart_VALRETIA;

using CommandLine;

using VALRETIA.SolidEdge.Basic;
using Environment = System.Environment;

namespace GenerateCamModel
{
    class Program
    {
        static void Main(string[] args)
        {
            // Exactly one of the two callbacks runs, depending on whether parsing succeeded.
            var result = Parser.Default.ParseArguments<Arguments>(args)
                .WithParsed(opts => RunOptionsAndReturnExitCode(opts))
                .WithNotParsed(errs => HandleParseError(errs));
        }

        /// <summary>
        /// Nothing touches Solid Edge unless ValidateOptions succeeds, and that call also fills the
        /// TargetPath and TargetFileName used below.
        /// </summary>
        private static void RunOptionsAndReturnExitCode(Arguments CliArguments)
        {
            string OptError;
            string startPath = AppDomain.CurrentDomain.BaseDirectory;

            if (CliArguments.ValidateOptions(out OptError))
            {
                if (CliArguments.Verbose)
                {
                    Console.WriteLine("Started " + AssemblyTitle() + ", Version "+AssemblyVersion());
                    Console.WriteLine("Input Part         : {0}", CliArguments.PartFile);
                    Console.WriteLine("Output Part        : {0}", CliArguments.OutputFile);
                    Console.WriteLine("Start processing...");
                }

                SolidEdgeFramework_VALRETIA.Application seApplication = ConnectToSE(CliArguments);

                if (seApplication != null)
                {

                    bool supportedSEVersion = Check(seApplication);

                    if (supportedSEVersion)
                    {
                        CAMGenerator camFrame = new CAMGenerator(seApplication, startPath, AssemblyTitle(), CliArguments);
                        camFrame.GenerateCamFile(CliArguments.TargetPath, CliArguments.TargetFileName, CliArguments.OutputFileType);

                        CloseSE(ref seApplication);

                        // CloseSE clears the reference only when it has quit the application, so a
                        // remaining reference means Solid Edge is still running.
                        if (seApplication != null)
                        {
                            Console.WriteLine("Cannot close Solid Edge!");
                            Environment.ExitCode = 2;
                        }

                    }
                    else
                    {
                        Console.WriteLine("This Version of Solid Edge is not supported!");
                        Environment.ExitCode = 3;
                    }

                }
                else
                {
                    Console.WriteLine("Solid Edge not started.");
                    Environment.ExitCode = 2;
                }



                if (CliArguments.Verbose)
                    Console.WriteLine("Finished processing...");
            }
            else
            {
                Console.WriteLine("Arguments not validated:");
                Console.WriteLine(OptError);
                Environment.ExitCode = 1;
            }
        }

        /// <summary>
        /// Prints only each error's tag, not its text, and then sets exit code 1.
        /// </summary>
        private static void HandleParseError(IEnumerable<Error> errs)
        {
            foreach (Error e in errs)
            {
                Console.WriteLine(e.Tag.ToString());
            }

            // Set application ERROR LEVEL
            Environment.ExitCode = 1;
        }

   /// <summary>
   /// Returns a usable application or null. A running instance with no documents is quit and, after
   /// a one-second pause, replaced by a fresh one. A running instance with documents yields null,
   /// so the caller stops with exit code 2. Without a running instance a new one is started,
   /// visible only in verbose mode. terminateSE marks the documents-open case, in which no new
   /// instance may be started.
   /// </summary>
   private static SolidEdgeFramework_VALRETIA.Application ConnectToSE(Arguments cliArguments)
        {
            bool terminateSE = false;
            SolidEdgeFramework_VALRETIA.Application seApplication = null;

            // Check if Solid Edge is already running
            try
            {
                seApplication = SolidEdgeHelper.Connect();
            }
            catch { }

            if (seApplication != null)
            {
                Console.WriteLine("Solid Edge running... trying to STOP");

                seApplication.Visible = true;
                terminateSE = true;

                if (seApplication.Documents.Count == 0)
                {
                    seApplication.Quit();
                    seApplication = null;   // release old instance
                    // The pause gives the quitting instance time before a new one is started.
                    System.Threading.Thread.Sleep(1000);

                    // restart Solid Edge
                    terminateSE = false;
                }
                else
                {
                    Console.WriteLine("Error: Solid Edge running and documents are opened!");
                    seApplication = null;
                }
            }

            if (!terminateSE && seApplication == null)
            {
                // start new instance
                seApplication = SolidEdgeHelper.Start();
                seApplication.Visible = cliArguments.Verbose;

                Console.WriteLine("Solid Edge started.");
            }

            return seApplication;
        }

        /// <summary>
        /// Quits Solid Edge and clears the caller's reference through ref. With documents open, it
        /// closes the active document without saving only when that document is a part. Otherwise
        /// it neither quits nor clears the reference.
        /// </summary>
        private static void CloseSE(ref SolidEdgeFramework_VALRETIA.Application seAppl)
        {
            SolidEdgePart_VALRETIA.PartDocument partDoc;

            if (seAppl.Documents.Count > 0)
            {
                seAppl.Visible = true;

                partDoc = seAppl.ActiveDocument as SolidEdgePart_VALRETIA.PartDocument;

                if (partDoc != null)
                {
                    partDoc.Close(false);
                    seAppl.Quit();
                    seAppl = null;              // release old instance
                }

            }
            else
            {
                seAppl.Quit();
                seAppl = null;      // release old instance
            }
        }

        /// <summary>
        /// True only for a non-null application whose version string has a major number at most
        /// ToolBase.MY_SE_MAX_VERSION; no minimum is checked. System.Version throws on a string it
        /// cannot parse.
        /// </summary>
        internal static bool Check(SolidEdgeFramework_VALRETIA.Application seApp)
        {
            bool result = false;

            if (seApp != null)
            {
                System.Version vnum = new System.Version(seApp.Version);
                if (vnum.Major <= VALRETIA.SETool.CamModeler.ToolBase.MY_SE_MAX_VERSION)
                {
                    result = true;
                }
            }
            return result;
        }


        /// <summary>
        /// Reads the title from the first AssemblyTitleAttribute on the executing assembly. The
        /// title is used for the console banner and as the program title passed to CAMGenerator.
        /// </summary>
        public static string AssemblyTitle()
        {
            // Get all Title attributes on this assembly
            object[] attributes = System.Reflection.Assembly.GetExecutingAssembly().GetCustomAttributes(typeof(System.Reflection.AssemblyTitleAttribute), false);

            // Select the first one
            return (attributes[0] as System.Reflection.AssemblyTitleAttribute).Title;
        }


        /// <summary>
        /// Returns the file version attribute, not the assembly version, for the verbose banner.
        /// </summary>
        public static string AssemblyVersion()
        {
            // Get all FileVersion attributes on this assembly
            object[] attributes = System.Reflection.Assembly.GetExecutingAssembly().GetCustomAttributes(typeof(System.Reflection.AssemblyFileVersionAttribute), false);

            // Return the first Version as string
            return (attributes[0] as System.Reflection.AssemblyFileVersionAttribute).Version;
        }

    }
}
