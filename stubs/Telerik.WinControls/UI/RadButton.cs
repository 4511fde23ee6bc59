// Stand-in for Telerik WinControls' RadButton (not served by any registry), built on a Windows Forms
// Button. GetChildAt(0) is its RadButtonElement, whose child 0 is the fill (ButtonFillElement) and
// child 1 the image-and-text layout; all of them set the button's own text, image, colours and font.
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Telerik.WinControls.Layouts;
using Telerik.WinControls.Primitives;

namespace Telerik.WinControls.UI
{
    public class RadButton : Button, ISupportInitialize
    {
        public RadButton()
        {
            FlatStyle = FlatStyle.Flat;
            UseVisualStyleBackColor = false;
            RootElement = new RootRadElement(this);
            ButtonElement = new RadButtonElement(this);
            RootElement.AddChild(ButtonElement);
        }

        public RootRadElement RootElement { get; private set; }

        public RadButtonElement ButtonElement { get; private set; }

        public string ThemeName { get; set; }

        public ContentAlignment ImageAlignment
        {
            get { return ImageAlign; }
            set { ImageAlign = value; }
        }

        public RadElement GetChildAt(int index)
        {
            return RootElement.GetChildAt(index);
        }

        void ISupportInitialize.BeginInit()
        {
        }

        void ISupportInitialize.EndInit()
        {
        }
    }

    public class RadButtonElement : RadElement
    {
        private readonly ButtonBase button;
        private readonly ImageAndTextLayoutPanel layoutPanel;

        public RadButtonElement(ButtonBase button)
            : base(button)
        {
            this.button = button;
            ButtonFillElement = new FillPrimitive(button);
            layoutPanel = new ImageAndTextLayoutPanel(button);
            AddChild(ButtonFillElement);
            AddChild(layoutPanel);
        }

        public FillPrimitive ButtonFillElement { get; private set; }

        public Image Image
        {
            get { return button.Image; }
            set { button.Image = value; }
        }

        public TextImageRelation TextImageRelation
        {
            get { return layoutPanel.TextImageRelation; }
            set { layoutPanel.TextImageRelation = value; }
        }

        public ContentAlignment ImageAlignment
        {
            get { return layoutPanel.ImageAlignment; }
            set { layoutPanel.ImageAlignment = value; }
        }
    }
}
