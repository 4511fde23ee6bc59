/*
 * Display modes; FullMode = 0 is the value an unset field takes.
 */
namespace LandaRen.TraceVoice.Lib
{
    public enum ViewMode
    {
        FullMode = 0,
        IndexingMode = 1,
        MiniMode = 2
    }
}
