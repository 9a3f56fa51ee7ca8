using System.IO;
using log4net.Util;

namespace VALRETIA.Framework.IO
{
    /// <summary>
    /// A log4net pattern converter writing Indent spaces, for a layout such as "%indent%message" (converter name
    /// "indent" in the log configuration): code sets Indent around the lines it wants indented.
    /// </summary>
    public class VALRETIAIndentConverter : PatternConverter
    {
        public static int Indent { get; set; }

        protected override void Convert(TextWriter writer, object state)
        {
            writer.Write(new string(' ', Indent));
        }
    }
}
