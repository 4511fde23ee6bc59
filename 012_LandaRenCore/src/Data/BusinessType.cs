/*
 * Base for serializable business objects that raise two notifications: a general change event
 * whose sender is the object, and a member-changed event that carries an enum value naming the
 * changed member.
 */
using System;

namespace LandaRen.Core.Data
{
	[Serializable]
	public abstract class BusinessType
	{
		/// <summary>
		/// Handlers are excluded from serialization, so a deserialized object starts with no
		/// subscribers and listeners must attach again.
		/// </summary>
		[NonSerialized]
		private ChangeEventHandler				changeDelegate;
		public event   ChangeEventHandler		Change	
		{
			add		{ this.changeDelegate += value;		}
			remove	{ this.changeDelegate -= value;		}
		}
		public virtual void OnChange()
		{
			if(null != this.changeDelegate)
				this.changeDelegate(this, new System.EventArgs());
		}

		[NonSerialized]
		private FlagAfterMemberChangedEventHandler	flagAfterMemberChangedDelegate;
		public event   FlagAfterMemberChangedEventHandler	FlagAfterMemberChanged
		{
			add		{ this.flagAfterMemberChangedDelegate += value;		}
			remove	{ this.flagAfterMemberChangedDelegate -= value;		}
		}
		public virtual void OnFlagAfterMemberChanged(Enum memberChanged)
		{
			// The enum value is passed as the sender argument in place of this object.
			if(null != this.flagAfterMemberChangedDelegate)
				this.flagAfterMemberChangedDelegate(memberChanged, new System.EventArgs());
		}
	}
}
