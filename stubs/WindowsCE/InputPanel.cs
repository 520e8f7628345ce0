// Stand-in for Microsoft.WindowsCE.Forms.InputPanel (.NET Compact Framework soft input panel).
// The desktop has no soft keyboard: the panel is never shown, so Enabled stays as set and Bounds is empty.
using System;
using System.Drawing;

namespace Microsoft.WindowsCE.Forms
{
    public class InputPanel
    {
        private bool enabled;

        public event EventHandler EnabledChanged;

        public bool Enabled
        {
            get { return enabled; }
            set
            {
                if (enabled == value) return;
                enabled = value;
                EnabledChanged?.Invoke(this, EventArgs.Empty);
            }
        }

        public Rectangle Bounds
        {
            get { return Rectangle.Empty; }
        }
    }
}
