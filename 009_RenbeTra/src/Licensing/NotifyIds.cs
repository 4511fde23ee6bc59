/*
 * Eleven integer constants in runs that restart at 1 (1 to 3, then 1 to 4 twice), plus three
 * shared ThemeRenderer instances for codes 6657 to 6659.
 */
namespace Licensing
{
	internal class NotifyIds
	{
		public const int Slot01=1;
		public const int Slot02=2;
		public const int Slot03=3;
		public const int Slot04=1;
		public const int Slot05=2;
		public const int Slot06=3;
		public const int Slot07=4;
		public const int Slot08=1;
		public const int Slot09=2;
		public const int Slot10=3;
		public const int Slot11=4;

		public static readonly ThemeRenderer Code6657=new ThemeRenderer(6657);
		public static readonly ThemeRenderer Code6658=new ThemeRenderer(6658);
		public static readonly ThemeRenderer Code6659=new ThemeRenderer(6659);
	}
}
