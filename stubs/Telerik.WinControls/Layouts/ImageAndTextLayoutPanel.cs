// Stand-in for Telerik WinControls (not served by any registry): the layout panel of a button
// element, which places the image and the text of the button it belongs to.
using System.Drawing;
using System.Windows.Forms;

namespace Telerik.WinControls.Layouts
{
    public class ImageAndTextLayoutPanel : RadElement
    {
        private readonly ButtonBase button;

        public ImageAndTextLayoutPanel(ButtonBase button)
            : base(button)
        {
            this.button = button;
        }

        public TextImageRelation TextImageRelation
        {
            get { return button.TextImageRelation; }
            set { button.TextImageRelation = value; }
        }

        public ContentAlignment ImageAlignment
        {
            get { return button.ImageAlign; }
            set { button.ImageAlign = value; }
        }
    }
}
