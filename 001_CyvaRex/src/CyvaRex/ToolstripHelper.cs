using System;
using System.Windows.Forms;

namespace CyvaRex
{
    /// <summary>
    /// ToolStrip that lets the click that activates an inactive window also reach the toolstrip
    /// item, so one click both focuses the window and triggers the button.
    /// </summary>
    public class ToolStripEx : ToolStrip
    {
        private bool clickThrough = true;

        /// <summary>
        /// Reports or sets a value indicating whether the ToolStrip can captures the click event when not active
        /// </summary>
        public bool ClickThrough
        {
            get { return clickThrough; }
            set { clickThrough = value; }
        }

        /// <summary>
        /// Processes Windows messages.
        /// </summary>
        /// <param name="m">The Windows Message to process.</param>
        protected override void WndProc(ref Message m)
        {
            // The base handler runs first because it sets the activation result that is examined
            // next.
            base.WndProc(ref m);

            // Only the activate-and-discard result is changed, so every other activation result is
            // left as the base produced it.
            if (clickThrough && m.Msg == NativeConstants.WM_MOUSEACTIVATE && m.Result == (IntPtr)NativeConstants.MA_ACTIVATEANDEAT)
            {
                m.Result = (IntPtr)NativeConstants.MA_ACTIVATE;
            }
        }
    }

    internal sealed class NativeConstants
    {
        /// <summary>
        /// Contains values for the System.Windows.Forms.Message.Msg property.
        /// Mouse Activation Value.
        /// </summary>
        internal const uint WM_MOUSEACTIVATE = 0x0021;

        /// <summary>
        /// Activates the window, and does not discard the mouse message.
        /// </summary>
        internal const uint MA_ACTIVATE = 1;

        /// <summary>
        /// Activates the window, and discards the mouse message.
        /// </summary>
        internal const uint MA_ACTIVATEANDEAT = 2;

        /// <summary>
        /// Does not activate the window, and does not discard the mouse message.
        /// </summary>
        internal const uint MA_NOACTIVATE = 3;

        /// <summary>
        /// Does not activate the window, but discards the mouse message.
        /// </summary>
        internal const uint MA_NOACTIVATEANDEAT = 4;

        /// <summary>
        /// Private constructor so the class only serves as a holder for constants.
        /// </summary>
        private NativeConstants() { }
    }
}
