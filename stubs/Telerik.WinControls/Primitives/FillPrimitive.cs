// Stand-in for Telerik WinControls (not served by any registry): the fill of an element. Its colours
// and font are those of the control it paints.
using System.Windows.Forms;

namespace Telerik.WinControls.Primitives
{
    public class FillPrimitive : RadElement
    {
        public FillPrimitive(Control host)
            : base(host)
        {
            GradientStyle = GradientStyles.Solid;
            NumberOfColors = 1;
        }

        /// <summary>Kept; the host control paints one solid colour.</summary>
        public GradientStyles GradientStyle { get; set; }

        public int NumberOfColors { get; set; }
    }
}
