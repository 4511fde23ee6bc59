using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

namespace Licensing
{
	/// <summary>
	/// Provides helper methods.
	/// </summary>
	internal class Helpers
	{
		/// <summary>
		/// Draws an editor's border.
		/// </summary>
		/// <param name="graphics">Graphics object</param>
		/// <param name="rectangle">Rectangle to colve</param>
		public static void DrawRaisedBorder(Graphics graphics, Rectangle rectangle)
		{
			// Light lines on the left and bottom with dark lines on top and right; the inner pair
			// is inset by one pixel.
			graphics.DrawLine(SystemPens.ControlLightLight, rectangle.Left, rectangle.Top, rectangle.Left, rectangle.Bottom - 1);
			graphics.DrawLine(SystemPens.ControlLightLight, rectangle.Left, rectangle.Bottom - 1, rectangle.Right - 1, rectangle.Bottom - 1);
			graphics.DrawLine(SystemPens.ControlLight, rectangle.Left + 1, rectangle.Top + 1, rectangle.Left + 1, rectangle.Bottom - 3);
			graphics.DrawLine(SystemPens.ControlLight, rectangle.Left + 1, rectangle.Bottom - 2, rectangle.Right - 2, rectangle.Bottom - 2);
			graphics.DrawLine(SystemPens.ControlDark, rectangle.Left + 1, rectangle.Top, rectangle.Right - 1, rectangle.Top);
			graphics.DrawLine(SystemPens.ControlDark, rectangle.Right - 1, rectangle.Top, rectangle.Right - 1, rectangle.Bottom - 2);
			graphics.DrawLine(SystemPens.ControlDarkDark, rectangle.Left + 2, rectangle.Top + 1, rectangle.Right - 2, rectangle.Top + 1);
			graphics.DrawLine(SystemPens.ControlDarkDark, rectangle.Right - 2, rectangle.Top + 1, rectangle.Right - 2, rectangle.Bottom - 3);
		}
		/// <summary>
		/// Converts a string representation of a Type instance to its native System Type object.
		/// </summary>
		/// <param name="typeName">String for Type conversion</param>
		/// <param name="baseType">Type object type, from which to get the current Assembly instance</param>
		/// <returns>Equivalent Type Object</returns>
		public static Type ResolveType(string typeName, System.Type baseType)
		{
			// A null or empty name returns null rather than throwing.
			if (typeName == null || typeName.Length == 0)
			{
				return null;
			}
			// A name that resolves directly is used as is; otherwise any text after the first
			// comma is dropped and the name is searched in baseType's assembly.
			Type type = Type.GetType(typeName);
			if (type != null)
			{
				return type;
			}
			int indexOfPartialQualification = typeName.IndexOf(',');
			if (indexOfPartialQualification != -1)
			{
				typeName = typeName.Substring(0, indexOfPartialQualification);
			}
			return baseType.Assembly.GetType(typeName);
		}
		/// <summary>
		/// apply XOR on all hashcodes
		/// </summary>
		/// <param name="objects">Array of objects</param>
		/// <returns>A hashcode</returns>
		public static int CombineHashes(string[] objects)
		{
			int hashCode = 0;
			foreach (string o in objects) 
			{
				// Plain XOR, so order does not matter, equal pairs cancel, an empty array gives 0,
				// and a null element throws.
				hashCode ^= o.GetHashCode();
			}
			return hashCode;
		}

        public static ControlStyles DoubleBufferStyle
        {
            get { return ControlStyles.OptimizedDoubleBuffer; }
        }

		/// <summary>
		/// Holds a pair of objects.
		/// </summary>
		internal class ObjectPair
		{
			private object first;
			private object second;

			public ObjectPair(object first, object second)
			{
				this.second = second;
				this.first = first;
			}

			public object First
			{
				get
				{
					return this.first;
				}
			}

			public object Second
			{
				get
				{
					return this.second;
				}
			}
		}

		/// <summary>
		/// Holds a boolean value that may not be set yet.
		/// </summary>
		internal class LazyBool
		{
			private bool value;
			private bool isUnset;

			public LazyBool()
			{
				// A new LazyBool without a value is unset, and reading Value throws until a value
				// is assigned.
				this.isUnset = true;
			}

			public LazyBool(bool value)
			{
				this.isUnset = false;
				this.value = value;
			}

			public bool Value
			{
				get
				{
					if (this.isUnset)
					{
						throw new NullReferenceException(StringTable.ReadString(5136));
					}
					return this.value;
				}
				set
				{
					this.isUnset = false;
					this.value = value;
				}
			}

			public bool IsUnset
			{
				get
				{
					return this.isUnset;
				}
				set
				{
					// Setting IsUnset back to true makes Value throw again while keeping the old
					// bool.
					this.isUnset = value;
				}
			}
		}
	}
}
