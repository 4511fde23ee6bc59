using System.Windows.Forms;

namespace MelmeTia
{
    /// <summary>
    /// Lays its controls out one under the other, in the order they are added (the recordings list).
    /// </summary>
    public class StackPanel : FlowLayoutPanel
    {
        public StackPanel()
        {
            FlowDirection = FlowDirection.TopDown;
            WrapContents = false;
            Margin = new Padding(0);
            Padding = new Padding(0);
        }
    }
}
