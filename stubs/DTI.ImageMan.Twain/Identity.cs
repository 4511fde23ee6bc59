// Stand-in for DTI.ImageMan.Twain.Identity and the last-error record: a scanner source is one
// subfolder of the scanner folder, named after it.
namespace DTI.ImageMan.Twain
{
    public class Identity
    {
        internal readonly string Folder;

        internal Identity(string folder)
        {
            Folder = folder;
            ProductName = System.IO.Path.GetFileName(folder);
        }

        public string ProductName { get; private set; }
    }

    public class TwainError
    {
        internal TwainError(string details)
        {
            Details = details;
        }

        public string Details { get; private set; }
    }
}
