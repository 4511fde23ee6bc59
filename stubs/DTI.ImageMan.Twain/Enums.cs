// Stand-in for DTI.ImageMan.Twain's enumerations: the capabilities, paper sizes, pixel types and
// user-interface modes the client sets on a scanner source.
namespace DTI.ImageMan.Twain
{
    public enum Capabilities
    {
        XResolution,
        YResolution,
        BitDepth,
        DuplexEnabled
    }

    public enum PaperSizes
    {
        None,
        USLetter
    }

    public enum PixelTypes
    {
        RGB,
        BitonalOneBitPerPixel
    }

    public enum UserInterfaces
    {
        DisableUserInterface
    }
}
