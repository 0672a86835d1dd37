// Stand-in for DevComponents.DotNetBar.Office2007Form (DotNetBar, not served by any registry):
// the Office-styled form base class, here a plain WinForms Form.
using System.Windows.Forms;

namespace DevComponents.DotNetBar
{
    public class Office2007Form : Form
    {
    }
}
