// Stand-in for the maker's logging library (CodesiteTrace): appends each message with its source name and
// level to a plain trace file, trace.log in the program's folder (or the file that AGT_TRACE_FILE names).
using System;
using System.Drawing;
using System.IO;

namespace Agilent.Bioanalyzer.Diagnostics
{
    /// <summary>Categories a message may be filed under.</summary>
    [Flags]
    public enum TraceFlags
    {
        None = 0,
        VespucciObjects = 1,
    }

    public class CodesiteTrace
    {
        private static readonly object Sync = new object();
        private readonly string name_;

        public CodesiteTrace(string name, Color color)
        {
            name_ = name;
        }

        public static string TraceFile
        {
            get
            {
                return Environment.GetEnvironmentVariable("AGT_TRACE_FILE")
                    ?? Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "trace.log");
            }
        }

        public void TraceError(string message) { Write("ERROR", message); }

        public void TraceError(string message, TraceFlags flags) { Write("ERROR", message); }

        public void TraceWarning(string message) { Write("WARNING", message); }

        private void Write(string level, string message)
        {
            try
            {
                lock (Sync)
                {
                    File.AppendAllText(TraceFile, string.Format("{0:yyyy-MM-dd HH:mm:ss.fff} {1} [{2}] {3}{4}",
                        DateTime.Now, level, name_, message, Environment.NewLine));
                }
            }
            catch (IOException)
            {
            }
        }
    }
}
