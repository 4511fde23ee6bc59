/*
 * Field pack standing in for a missing value. It is not valued, always reports a null Value,
 * ignores assignments, and draws in the editor's disabled color.
 */
using System.Drawing;

using Licensing;

namespace RenbeTra.SmartFieldPackEditor
{
	public class EmptyFieldPack:FieldPack
	{
		private FieldPack _parentFieldPack;

		public EmptyFieldPack(FieldPack parentFieldPack,string nullString):
			base()
		{
			_parentFieldPack=parentFieldPack;
			IsValued=false;
			NullString=nullString;
		}

		public FieldPack ParentFieldPack
		{
			get
			{ return _parentFieldPack;}
		}

		public override FieldPackEditor OwnerEditor
		{
			set
			{
				base.OwnerEditor=value;
				SeparatorWidth=0;

				string text;
				// An empty or null NullString falls back to string-table entry 4031; each
				// assignment of OwnerEditor appends another field.
				if ((NullString!=null) && (NullString.Length!=0))
				{
					text=NullString;
				}
				else
				{
					text=StringTable.ReadString(4031);
				}
				StaticField field=new StaticField(text);
				AddField(field);
				field.Selectable=true;
			}
		}

		public override object Value
		{
			get
			{ return null;}
			set
			{}
		}

		public override Color ForeColor
		{
			get
			{ return OwnerEditor.DisabledForeColor;}
			set
			{ base.ForeColor=value;}
		}
	}
}
