// Stand-in for the taskbar-progress library Windows7.DesktopIntegration (Windows 7 taskbar integration,
// not available on Mono/Linux). There is no Windows taskbar here, so SetTaskbarProgress does nothing.
using System.Windows.Forms;

namespace Windows7.DesktopIntegration.WindowsForms
{
    public static class WindowsFormsExtensions
    {
        public static void SetTaskbarProgress(this ToolStripProgressBar bar)
        {
        }
    }
}
