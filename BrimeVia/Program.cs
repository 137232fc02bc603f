using System;
using System.Windows.Forms;

namespace BrimeVia
{
    static class Program
    {
        [STAThread]
        static void Main()
        {
            try
            {
                Application.Run(new Main());
            }
            catch (ObjectDisposedException)
            {
                // Main closes itself in Load when another copy is running; Mono then cannot show
                // the disposed form, and this copy ends here.
            }
        }
    }
}
