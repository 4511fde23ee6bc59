/*
 * Short-backed note type enum whose only member, FaxCoversheetNote, is 1.
 */
namespace LandaRen.Trace.Core.Notes
{
    public enum NoteTypeEnum : short
    {
        FaxCoversheetNote = 1
    }
}
