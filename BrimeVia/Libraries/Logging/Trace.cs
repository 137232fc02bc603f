using System;
using System.IO;

namespace BrimeVia.Libraries.Logging
{
    /// <summary>
    /// Performs tracing of messages to a BrimeVia.log file in the app directory
    /// </summary>
    public static class Trace
    {
        /// <summary>
        /// The path is the base directory plus the file name with no separator added, so it relies
        /// on BaseDirectory ending in a separator.
        /// </summary>
        private static string f_writePath = AppDomain.CurrentDomain.BaseDirectory + "BrimeVia.log";

        /// <summary>
        /// Off by default; Write does nothing until a caller sets this to true.
        /// </summary>
        public static bool ShouldTrace = false;

        /// <summary>
        /// Writes the given message to the BrimeVia.log file
        /// </summary>
        /// <param name="message">The message to log</param>
        public static void Write(string message)
        {
            if (ShouldTrace)
            {
                // Any failure to open or write the file is swallowed, so logging can never throw
                // into the caller.
                try
                {
                    // Opening in append mode adds to an existing log and creates the file when it
                    // is absent.
                    using (StreamWriter sw = new StreamWriter(f_writePath, true))
                    {
                        sw.WriteLine(DateTime.Now.ToString() + " - " + message);
                        sw.Close();
                    }
                }
                catch
                {
                }
            }
        }
    }
}
