/*
 * Lists the interface kinds a profile can target: None and Engage.
 */
namespace LandaRen.Core.Audio
{
    public enum AudioInterfaceTypes
    {
        None,
        Engage
    }
}
