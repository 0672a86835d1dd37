/*
 * An Installer found by install tools through RunInstaller(true); its constructor only builds an
 * empty component container.
 */
using System.ComponentModel;
using System.Configuration.Install;

namespace MiroTo
{
    [RunInstaller(true)]
    public partial class ProjectInstaller : Installer
    {
        public ProjectInstaller()
        {
            InitializeComponent();
        }
    }
}
