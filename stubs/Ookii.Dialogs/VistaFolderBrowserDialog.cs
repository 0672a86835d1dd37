// Stand-in for Ookii.Dialogs.VistaFolderBrowserDialog (Ookii.Dialogs, not served by any registry):
// the Vista-style folder picker, here WinForms' FolderBrowserDialog with the members the callers use.
using System.Windows.Forms;

namespace Ookii.Dialogs
{
    public class VistaFolderBrowserDialog
    {
        private readonly FolderBrowserDialog dialog = new FolderBrowserDialog();

        public string Description { get; set; } = "";

        // The Vista dialog shows the description as its window title; FolderBrowserDialog has no
        // title of its own, so either way the text is shown above the folder tree.
        public bool UseDescriptionForTitle { get; set; }

        public string SelectedPath
        {
            get { return dialog.SelectedPath; }
            set { dialog.SelectedPath = value; }
        }

        public DialogResult ShowDialog()
        {
            dialog.Description = Description;
            return dialog.ShowDialog();
        }
    }
}
