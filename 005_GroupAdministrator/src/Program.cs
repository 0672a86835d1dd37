/*
 * Runs frmGroupAdmin as the main window of a single-threaded-apartment Windows Forms application.
 */
using System;
using System.Windows.Forms;

namespace Group_Administrator
{
    static class Program
    {
        [STAThread]
        static void Main()
        {
            Application.Run(new frmGroupAdmin());
        }
    }
}
