using System;
using System.Windows.Forms;

namespace Deploy3G
{
    static class Program
    {
        /// <summary>
        /// The optional first argument is the host address to start on.
        /// </summary>
        [STAThread]
        static void Main(string[] args)
        {
            Application.EnableVisualStyles();
            Application.SetCompatibleTextRenderingDefault(false);
            Application.Run(new Form1(args.Length > 0 ? args[0] : null));
        }
    }
}
