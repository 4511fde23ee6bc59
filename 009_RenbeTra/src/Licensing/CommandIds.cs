/*
 * Two integer constants plus three shared ThemeRenderer instances for codes 6145 to 6147, each
 * built once at type initialization.
 */
namespace Licensing
{
	internal class CommandIds
	{
		public const int Slot01=1;
		public const int Slot02=2;

		public static readonly ThemeRenderer Code6145=new ThemeRenderer(6145);
		public static readonly ThemeRenderer Code6146=new ThemeRenderer(6146);
		public static readonly ThemeRenderer Code6147=new ThemeRenderer(6147);
	}
}
