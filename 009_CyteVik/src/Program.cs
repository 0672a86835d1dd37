/*
 * Runs the application's message loop with FrmDirectoryConfig as the main window.
 */
using System;
using System.Windows.Forms;

namespace CyteVik
{
    static class Program
    {
        [STAThread]
        static void Main()
        {
            Application.Run(new FrmDirectoryConfig());
        }
    }
}
