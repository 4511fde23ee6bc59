/*
 * Fixed text field that stays read-only whatever is assigned and is not selectable unless a caller
 * sets it. It is drawn centered on one line in the pack's font.
 */
namespace RenbeTra.SmartFieldPackEditor
{
	using System.Drawing;

	public class StaticField : Field
	{

		public static readonly string StaticFieldName=Resource.GetString("StaticField_StaticFieldName");

		public StaticField(string staticString):
			this(staticString,StaticFieldName)
		{
			
		
		}

		public StaticField(string staticString,string fieldName):
			base()
		{
			Name=fieldName;
			Value=staticString;
			this.Selectable=false;
		}

		public override bool ReadOnly
		{
			get
			{ return true;}
			set
			{}
		}

		public override void Draw(Graphics graphics,Rectangle rect,bool selected)
		{
			Color col;
			// If either the pack or its editor is disabled, the text uses the editor's disabled
			// color. The text rectangle passes through TransformRectIfRTL.
			if ((!OwnerFieldPack.Enabled) || (!OwnerFieldPack.OwnerEditor.Enabled))
			{
				col=OwnerFieldPack.OwnerEditor.DisabledForeColor;
			}
			else
			{
				col=this.ForeColor;
			}
			Rectangle textRect=TransformRectIfRTL(rect);
			Win32Calls.DrawText(graphics,Text,ref textRect,OwnerFieldPack.Font,
				col,
				Win32Calls.DT_CENTER|Win32Calls.DT_VCENTER|Win32Calls.DT_SINGLELINE |
				(OwnerFieldPack.OwnerEditor.IsRightToLeft ? Win32Calls.DT_RTLREADING : 0 ));

			if (selected)
			{
				Pen pen=new Pen(SystemColors.ControlText);
				pen.DashStyle=System.Drawing.Drawing2D.DashStyle.Dot;
				
				// Selection shows as a dotted line along the untransformed rectangle's bottom, one
				// pixel past its right edge.
				graphics.DrawLine(pen,rect.Left,rect.Bottom,rect.Right+1,rect.Bottom);
			}
		}
	}
}
