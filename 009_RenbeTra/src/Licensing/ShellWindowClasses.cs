/*
 * Fifteen string constants naming shell elements, several with horizontal, vertical or open
 * variants; the class is sealed and holds nothing beyond the constants.
 */
namespace Licensing
{
	internal sealed class ShellWindowClasses
	{
		public const string ExplorerBarClass="ExplorerBar";
		/// <summary>
		/// Casing is part of each value, as with the lowercase b here; consts are copied into every
		/// use site at compile time.
		/// </summary>
		public const string PlacesBarClass="Placesbar";
		public const string StartClass="Start";
		public const string StartMenuClass="StartMenu";
		public const string TaskBandClass="TaskBand";
		public const string TaskBandGroupMenuClass="TaskBandGroupMenu";
		public const string TaskBandVertClass="TaskBandVert";
		public const string TaskBarClass="TaskBar";
		public const string TaskBarVertClass="TaskBarVert";
		public const string TrayNotifyClass="TrayNotify";
		public const string TrayNotifyHorizClass="TrayNotifyHoriz";
		public const string TrayNotifyHorizOpenClass="TrayNotifyHorizOpen";
		public const string TrayNotifyVertClass="TrayNotifyVert";
		public const string TrayNotifyVertOpenClass="TrayNotifyVertOpen";
		public const string ShellClass="Shell";
	}
}
