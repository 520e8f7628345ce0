// Stand-in for Dotnetrix.Controls.TabControl (a freeware coloured tab control): a WinForms
// TabControl that paints its tabs in TabColor / SelectedTabColor.
using System.Drawing;
using System.Windows.Forms;

namespace Dotnetrix.Controls
{
    public class TabControl : System.Windows.Forms.TabControl
    {
        public Color TabColor { get; set; } = SystemColors.Control;
        public Color SelectedTabColor { get; set; } = SystemColors.Control;
        /// <summary>Paint the strip behind the tabs in the control's BackColor.</summary>
        public bool UseBackColorBehindTabs { get; set; }

        public TabControl()
        {
            DrawMode = TabDrawMode.OwnerDrawFixed;
        }

        protected override void OnDrawItem(DrawItemEventArgs e)
        {
            using (Brush back = new SolidBrush(e.Index == SelectedIndex ? SelectedTabColor : TabColor))
                e.Graphics.FillRectangle(back, e.Bounds);
            TextRenderer.DrawText(e.Graphics, TabPages[e.Index].Text, Font, e.Bounds, ForeColor);
            base.OnDrawItem(e);
        }
    }
}
