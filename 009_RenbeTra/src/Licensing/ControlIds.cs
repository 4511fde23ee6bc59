/*
 * Groups fifty-one integer constants and thirty-seven shared ThemeRenderer instances. The
 * constants come in runs that restart at 1: one run of two, three runs of three, then ten runs of
 * four. Many names therefore share a value, and only the name, not the number, tells them apart.
 * The renderers cover the consecutive codes 6401 to 6437 and are built once at type
 * initialization, so every reader of a field gets the same instance.
 */
namespace Licensing
{
	internal class ControlIds
	{
		/// <summary>
		/// Because values repeat across runs, two of these constants with equal values cannot both
		/// appear as case labels in one switch statement; the compiler rejects duplicate labels.
		/// </summary>
		public const int Slot01=1;
		public const int Slot02=2;
		/// <summary>
		/// Three runs of three start here, from Slot03 to Slot11, each counting 1, 2, 3.
		/// </summary>
		public const int Slot03=1;
		public const int Slot04=2;
		public const int Slot05=3;
		public const int Slot06=1;
		public const int Slot07=2;
		public const int Slot08=3;
		public const int Slot09=1;
		public const int Slot10=2;
		public const int Slot11=3;
		/// <summary>
		/// From here to Slot51 the values repeat in ten runs of four, each counting 1 to 4. Each
		/// value is written out literally, so adding a slot inside a run shifts nothing else.
		/// </summary>
		public const int Slot12=1;
		public const int Slot13=2;
		public const int Slot14=3;
		public const int Slot15=4;
		public const int Slot16=1;
		public const int Slot17=2;
		public const int Slot18=3;
		public const int Slot19=4;
		public const int Slot20=1;
		public const int Slot21=2;
		public const int Slot22=3;
		public const int Slot23=4;
		public const int Slot24=1;
		public const int Slot25=2;
		public const int Slot26=3;
		public const int Slot27=4;
		public const int Slot28=1;
		public const int Slot29=2;
		public const int Slot30=3;
		public const int Slot31=4;
		public const int Slot32=1;
		public const int Slot33=2;
		public const int Slot34=3;
		public const int Slot35=4;
		public const int Slot36=1;
		public const int Slot37=2;
		public const int Slot38=3;
		public const int Slot39=4;
		public const int Slot40=1;
		public const int Slot41=2;
		public const int Slot42=3;
		public const int Slot43=4;
		public const int Slot44=1;
		public const int Slot45=2;
		public const int Slot46=3;
		public const int Slot47=4;
		public const int Slot48=1;
		public const int Slot49=2;
		public const int Slot50=3;
		public const int Slot51=4;

		/// <summary>
		/// Each renderer is constructed from its own code, and the number in the field name matches
		/// the value passed in; keep the two in step when adding one.
		/// </summary>
		public static readonly ThemeRenderer Code6401=new ThemeRenderer(6401);
		public static readonly ThemeRenderer Code6402=new ThemeRenderer(6402);
		public static readonly ThemeRenderer Code6403=new ThemeRenderer(6403);
		public static readonly ThemeRenderer Code6404=new ThemeRenderer(6404);
		public static readonly ThemeRenderer Code6405=new ThemeRenderer(6405);
		public static readonly ThemeRenderer Code6406=new ThemeRenderer(6406);
		public static readonly ThemeRenderer Code6407=new ThemeRenderer(6407);
		public static readonly ThemeRenderer Code6408=new ThemeRenderer(6408);
		public static readonly ThemeRenderer Code6409=new ThemeRenderer(6409);
		public static readonly ThemeRenderer Code6410=new ThemeRenderer(6410);
		public static readonly ThemeRenderer Code6411=new ThemeRenderer(6411);
		public static readonly ThemeRenderer Code6412=new ThemeRenderer(6412);
		public static readonly ThemeRenderer Code6413=new ThemeRenderer(6413);
		public static readonly ThemeRenderer Code6414=new ThemeRenderer(6414);
		public static readonly ThemeRenderer Code6415=new ThemeRenderer(6415);
		public static readonly ThemeRenderer Code6416=new ThemeRenderer(6416);
		public static readonly ThemeRenderer Code6417=new ThemeRenderer(6417);
		public static readonly ThemeRenderer Code6418=new ThemeRenderer(6418);
		public static readonly ThemeRenderer Code6419=new ThemeRenderer(6419);
		public static readonly ThemeRenderer Code6420=new ThemeRenderer(6420);
		public static readonly ThemeRenderer Code6421=new ThemeRenderer(6421);
		public static readonly ThemeRenderer Code6422=new ThemeRenderer(6422);
		public static readonly ThemeRenderer Code6423=new ThemeRenderer(6423);
		public static readonly ThemeRenderer Code6424=new ThemeRenderer(6424);
		public static readonly ThemeRenderer Code6425=new ThemeRenderer(6425);
		public static readonly ThemeRenderer Code6426=new ThemeRenderer(6426);
		public static readonly ThemeRenderer Code6427=new ThemeRenderer(6427);
		public static readonly ThemeRenderer Code6428=new ThemeRenderer(6428);
		public static readonly ThemeRenderer Code6429=new ThemeRenderer(6429);
		public static readonly ThemeRenderer Code6430=new ThemeRenderer(6430);
		public static readonly ThemeRenderer Code6431=new ThemeRenderer(6431);
		public static readonly ThemeRenderer Code6432=new ThemeRenderer(6432);
		public static readonly ThemeRenderer Code6433=new ThemeRenderer(6433);
		public static readonly ThemeRenderer Code6434=new ThemeRenderer(6434);
		public static readonly ThemeRenderer Code6435=new ThemeRenderer(6435);
		public static readonly ThemeRenderer Code6436=new ThemeRenderer(6436);
		/// <summary>
		/// Last of the thirty-seven renderers; the codes run without gaps from 6401.
		/// </summary>
		public static readonly ThemeRenderer Code6437=new ThemeRenderer(6437);
	}
}
