/*
 * Combo box that drops every key-up window message before the base control handles it.
 */
using System.Windows.Forms;

namespace TechnicalAnalysis
{
    public class NoKeyUpCombo : ComboBox
    {
        public NoKeyUpCombo()
        { }
        private const int WM_KEYUP = 0x0101;
        protected override void WndProc(ref Message m)
        {
            if (m.Msg == WM_KEYUP) return;
            base.WndProc(ref m);
        }
    }
}
