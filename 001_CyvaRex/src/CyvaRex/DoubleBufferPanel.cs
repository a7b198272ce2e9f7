using System.Windows.Forms;

namespace CyvaRex
{
    /// <summary>
    /// Panel that paints through a back buffer, so the image pane does not flicker while it is
    /// zoomed, scrolled or a zoom rectangle is dragged.
    /// </summary>
    public class DoubleBufferPanel : Panel
    {
        public DoubleBufferPanel()
        {
            SetStyle(ControlStyles.OptimizedDoubleBuffer | ControlStyles.AllPaintingInWmPaint | ControlStyles.UserPaint, true);
            UpdateStyles();
        }
    }
}
