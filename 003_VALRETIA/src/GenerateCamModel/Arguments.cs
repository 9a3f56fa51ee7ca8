/*
 * Holds the command-line options that CommandLineParser fills and checks them against the file
 * system before any processing starts. ValidateOptions must run before TargetPath and
 * TargetFileName are read, because it is the code that fills them from the output path.
 */
using CommandLine;

using System.IO;

namespace GenerateCamModel
{
    class Arguments
    {
        [Option('f', "file", Required = true, HelpText = "Part with tolerances")]
        public string PartFile { get; set; }

        [Option('o', "output", Required = true, HelpText = "Output CAM model file")]
        public string OutputFile { get; set; }

        [Option('g', "generate", Required = false,
                Default = "par", HelpText = "Generate file format (par, x_t, jt, xgl, sat, model, catpart, igs, stp, stl, plmxml)")]
        public string OutputFileType { get; set; }


        [Option('v', "verbose", Default = false,
            HelpText = "Prints all messages to standard output.")]
        public bool Verbose { get; set; }

        public string TargetPath = "";
        public string TargetFileName;

        /// <summary>
        /// Returns false if the input file is missing or the output directory does not exist, and
        /// appends each message to OptError. For example, output "out\model.par" gives TargetPath
        /// as the full path of "out" and TargetFileName as "model".
        /// </summary>
        public bool ValidateOptions(out string OptError)
        {
            bool stateOk = true;
            OptError = "";

            if (!string.IsNullOrEmpty(PartFile))
            {
                if (!File.Exists(PartFile))
                {
                    OptError += string.Format("Input PAR file not found '{0}'", PartFile);
                    stateOk = false;
                }
            }

            if (!string.IsNullOrEmpty(OutputFile))
            {
                TargetPath = Path.GetDirectoryName(Path.GetFullPath(OutputFile));
                TargetFileName = Path.GetFileNameWithoutExtension(OutputFile);
                if (string.IsNullOrEmpty(TargetPath) || string.IsNullOrEmpty(TargetFileName) || !Directory.Exists(TargetPath))
                {
                    OptError += string.Format("Output directory not found '{0}'", OutputFile);
                    stateOk = false;
                }
            }
            return stateOk;
        }
    }
}
