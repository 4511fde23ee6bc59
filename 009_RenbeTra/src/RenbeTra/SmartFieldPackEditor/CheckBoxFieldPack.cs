using System;

namespace RenbeTra.SmartFieldPackEditor
{
	/// <summary>
	/// A pack holding one check box; its Value is the checked state (bool).
	/// </summary>
	public class CheckBoxFieldPack : FieldPack
	{
		public static readonly string FieldPackName = "CheckBox";

		private bool mChecked = true;

		public event EventHandler CheckedChanged;

		public CheckBoxFieldPack()
		{
			Name = FieldPackName;
			IsNull = false;
			Anchored = true;
			SeparatorWidth = 2;
			AddField(new CheckboxField(mChecked));
		}

		public override object Value
		{
			get { return mChecked; }
			set
			{
				BeginValueSet();
				bool newValue = Convert.ToBoolean(value);
				if (newValue != mChecked)
				{
					mChecked = newValue;
					UpdateFields();
					base.Value = mChecked;
					OnCheckedChanged();
				}
				EndValueSet();
			}
		}

		protected override void UpdateFields()
		{
			BeginUpdateFields();
			GetField(0).Value = mChecked;
			EndUpdateFields();
		}

		protected virtual void OnCheckedChanged()
		{
			if (CheckedChanged != null)
				CheckedChanged(this, EventArgs.Empty);
		}
	}

	/// <summary>
	/// A check box that enables the other value packs of its editor while checked and disables
	/// them while unchecked.
	/// </summary>
	public class DisablingCheckBoxFieldPack : CheckBoxFieldPack
	{
		public override FieldPackEditor OwnerEditor
		{
			get { return base.OwnerEditor; }
			set
			{
				base.OwnerEditor = value;
				EnableOtherPacks();
			}
		}

		protected override void OnCheckedChanged()
		{
			EnableOtherPacks();
			base.OnCheckedChanged();
		}

		private void EnableOtherPacks()
		{
			if (OwnerEditor == null)
				return;
			for (int i = 0; i < OwnerEditor.Count; i++)
			{
				FieldPack pack = OwnerEditor.GetFieldPack(i);
				if (pack != this && !(pack is ExtremityButtonPack))
					pack.Enabled = (bool)Value;
			}
		}
	}
}
