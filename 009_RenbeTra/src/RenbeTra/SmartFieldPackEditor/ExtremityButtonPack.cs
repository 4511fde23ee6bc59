/*
 * Anchored, unvalued pack of buttons laid out leftward from the right edge of the space it is
 * given. Drawing is skipped while the buttons take no width.
 */
using System.Drawing;

using RenbeTra.SmartFieldPackEditor;

namespace RenbeTra.SmartFieldPackEditor
{	
	public class ExtremityButtonPack:FieldPack
	{
		public static readonly string FieldPackName=Resource.GetString("ExtremityButtonPack_FieldPackName");

		public ExtremityButtonPack():
			base()
		{
			Anchored=true;
			IsValued=false;
		    Name=FieldPackName;
		}

		public override void RepositionFields(Graphics graphics, Rectangle availableRect)
		{
			Rectangle allAvailableRect=availableRect;

		    foreach(Field field in this)
		    {
		        Size fieldSize=field.GetSize(graphics);
			    
		        if (fieldSize.Width > 0)
            	{
					// Fields stack leftward. With a 100-wide area at x 0 and two 16-wide fields,
					// they land at x 84 and 68, leaving 68 for the rest. Zero-width fields take no
					// space, and field rectangles use y 0, not availableRect.Top.
					Rectangle rect=new Rectangle(availableRect.Right-fieldSize.Width,0,fieldSize.Width,fieldSize.Height);
					field.CurrentlyDisplayedAtRect=rect;

					availableRect=new Rectangle(availableRect.Left,availableRect.Top,availableRect.Width-fieldSize.Width,availableRect.Height);
            	}
            }

			// The pack's own rectangle is the area its buttons take.
			Rectangle buttonsRect=new Rectangle(availableRect.Right,availableRect.Top,allAvailableRect.Right-availableRect.Right,availableRect.Height);
			this.CurrentlyDisplayedAtRect=buttonsRect;
		}

		public override void Draw (Graphics graphics)
		{
		    foreach(Field field in this)
		    {
				if (this.CurrentlyDisplayedAtRect.Width > 0)
				{
					field.Draw(graphics,field.CurrentlyDisplayedAtRect,field==OwnerEditor.SelectedField && OwnerEditor.Focused);
				}
			}
		}
	}
}
