using System;
using System.Diagnostics;
using System.IO;

namespace IxriLia
{
    /// <summary>
    /// Program process manager class.
    /// </summary>
    class ProcessManager
    {
        private string _path;
        private Process[] _processes;

        /// <summary>
        /// Constructor for the class.
        /// </summary>
        /// <param name="path">Fully qualified path of the program executable.</param>
        public ProcessManager(string path)
        {
            _path = path;
        }

        /// <summary>
        /// Function get a count of active processes for the program.
        /// </summary>
        /// <returns>The number of program processes.</returns>
        public int GetProcessList()
        {
            _processes = Process.GetProcessesByName(Path.GetFileNameWithoutExtension(_path));
            return (_processes.Length);
        }

        /// <summary>
        /// Function kills all program processes.
        /// </summary>
        public void Kill()
        {
            if (_processes == null)
                return;

            for (int i = 0; i < _processes.Length; i++)
            {
                try
                {
                    _processes[i].Kill();
                }
                catch (Exception)
                {
                    ;
                }
            }
        }

        /// <summary>
        /// Function starts the program executable.
        /// </summary>
        /// <returns>True when the program was started.</returns>
        public bool Start()
        {
            if (File.Exists(_path))
            {
                try
                {
                    ProcessStartInfo startInfo = new ProcessStartInfo(_path);
                    Process.Start(startInfo);
                    return (true);
                }
                catch (Exception)
                {
                    ;
                }
            }

            return (false);
        }
    }
}
