using SolreTra.GarvevexIII.Diagnostics;

namespace SolreTra.Garvevex.Logging
{
    public class WindowLogging : BaseLog
    {
        private readonly SharedTraceSwitch traceSwitch = new SharedTraceSwitch(SwitchId.General);

        /// <summary>
        /// Filters by the shared General trace switch, not by the Level property.
        /// </summary>
        public override void Write(Level level, string message)
        {
            Level tracelevel = LogFactory.ConvertTrace(traceSwitch.Level);
            // Writes only when the switch is not Off and the message level is at or above the
            // switch level, so Off on the switch writes nothing.
            if(tracelevel != Level.Off && level >= tracelevel)
            {
                System.Diagnostics.Trace.WriteLine(message, level.ToString());
            }
        }

        public Level Level { get; set; }

        /// <summary>
        /// Compares only against the Level property, independent of the switch Write uses.
        /// </summary>
        public override bool IsEnabled(Level level)
        {
            return level >= Level;
        }
    }

}
