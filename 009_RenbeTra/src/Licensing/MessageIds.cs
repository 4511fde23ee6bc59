/*
 * Nine integer constants and ten shared ThemeRenderer instances for the consecutive codes 5633 to
 * 5642, all built at type initialization.
 */
namespace Licensing
{
	internal class MessageIds
	{
		/// <summary>
		/// The first three slots all equal 1, Slot04 to Slot07 count 2 to 5, and the last two
		/// return to 1, so a value does not identify a slot.
		/// </summary>
		public const int Slot01=1;
		public const int Slot02=1;
		public const int Slot03=1;
		public const int Slot04=2;
		public const int Slot05=3;
		public const int Slot06=4;
		public const int Slot07=5;
		public const int Slot08=1;
		public const int Slot09=1;

		public static readonly ThemeRenderer Code5633=new ThemeRenderer(5633);
		public static readonly ThemeRenderer Code5634=new ThemeRenderer(5634);
		public static readonly ThemeRenderer Code5635=new ThemeRenderer(5635);
		public static readonly ThemeRenderer Code5636=new ThemeRenderer(5636);
		public static readonly ThemeRenderer Code5637=new ThemeRenderer(5637);
		public static readonly ThemeRenderer Code5638=new ThemeRenderer(5638);
		public static readonly ThemeRenderer Code5639=new ThemeRenderer(5639);
		public static readonly ThemeRenderer Code5640=new ThemeRenderer(5640);
		public static readonly ThemeRenderer Code5641=new ThemeRenderer(5641);
		public static readonly ThemeRenderer Code5642=new ThemeRenderer(5642);
	}
}
