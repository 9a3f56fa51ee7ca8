using log4net;

namespace VALRETIA.Framework.IO
{
    /// <summary>Debug tracing of the methods a tool enters, on the tool's logger.</summary>
    public class TraceClavier
    {
        private readonly ILog _logger;

        public TraceClavier(ILog logger)
        {
            _logger = logger;
        }

        public void TraceIn(string format, params object[] args)
        {
            if (_logger.IsDebugEnabled) _logger.Debug("-> " + string.Format(format, args));
        }
    }
}
