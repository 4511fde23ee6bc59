/*
 * Adapter firmware kinds; NotFound is -1, outside the firmware values 0 and 1.
 */
namespace LandaRen.TraceVoice.Lib
{
    public enum AdapterTypeEnum
    {
        NotFound = -1,
        OldAdapterFirmware = 0,
        NewAdapterFirmware = 1
    }
}
