/*
 * Adds a required flag, a validity state, an instance name and value-based equality to the
 * change-notifying base. Subclasses supply Validate, which decides validity and records it through
 * SetValidState, along with an error message and Clone. Setting IsRequired re-runs Validate
 * immediately.
 */
using System;

namespace LandaRen.Core.Data
{
	[Serializable]
	public abstract class StrongBusinessType : BusinessType, ICloneable
	{
		#region Property names
		private const string PROP_INSTANCENAME		= "InstanceName";
		private const string PROP_ISREQUIRED		= "IsRequired";
		private const string PROP_ISVALID			= "IsValid";
		#endregion

		protected string		instanceNameValue;
		protected bool			isRequiredValue;
		private   bool			isValidValue;

		public abstract string ErrorMessage {
			get;
		}

		public abstract Object Clone();
		
		protected abstract void Validate();

		#region Constructers
		public StrongBusinessType()
		{
			this.Initialize( false, string.Empty );
		}
		public StrongBusinessType( bool isRequired )
		{
			this.Initialize( isRequired, string.Empty );
		}
		public StrongBusinessType( bool isRequired, string instanceName )
		{
			this.Initialize( isRequired, instanceName );
		}

		private void Initialize( bool isRequired, string instanceName )
		{
			this.instanceNameValue	= instanceName;
			this.isRequiredValue	= isRequired;
			// A new instance starts valid only when it is not required; for example, the
			// constructor given true starts invalid until Validate says otherwise.
			this.isValidValue		= !isRequired;
		}
		#endregion

		public virtual string InstanceName
		{
			get
			{
				return this.instanceNameValue;
			}
		}

		public virtual bool IsRequired
		{
			get
			{
				return this.isRequiredValue;
			}
			set 
			{
				this.isRequiredValue = value;
				// Validation runs again after the flag changes so that IsValid reflects the new
				// requirement at once.
				this.Validate();
			}
		}

		public virtual bool IsValid
		{
			get
			{
				return this.isValidValue;
			}
		}

		/// <summary>
		/// Validity is private, so subclasses report the outcome of Validate through this method;
		/// Initialize is the only other place that writes it.
		/// </summary>
		protected void SetValidState( bool valid )
		{
			this.isValidValue = valid;
		}

		/// <summary>
		/// Two nulls count as equal; otherwise both must be StrongBusinessType and are compared
		/// through the instance Equals; any other mix, including a single null, gives false.
		/// </summary>
		public static bool Equals( Object objA, Object objB )
		{
			// if both objects are null, then return they are equal
			if( null == objA && null == objB )
				return true;

			// otherwise, if both objects are StrongBusinessType do a comparison
			if( objA is StrongBusinessType && objB is StrongBusinessType )
				return
					objA != null ?
					((StrongBusinessType)objA).Equals( objB ) :
					objB != null && objB.Equals( objA );
			
			// in all other cases we don't want to return they are equal
			return false;
		}

		public override bool Equals(Object o)
		{
			return ( o is StrongBusinessType && this.Equals((StrongBusinessType)o) );
		}

		public bool Equals(StrongBusinessType o)
		{
			if ( null == o )
				return false;

			// This comparison looks only at name, validity and the required flag.
			return 
				this.instanceNameValue	== o.instanceNameValue && 
				this.isValidValue		== o.isValidValue && 
				this.isRequiredValue	== o.isRequiredValue;
		}

		public override int GetHashCode()
		{
			return base.GetHashCode();
		}
	}
}
