// Stand-in for PXPrintBoot.exe, the outside program the scan job starts with the path of a TIFF:
// it prints the TIFF to the capture printer by putting it into that printer's spool folder (the
// capture printer stand-in's setting), so the scan arrives at the client as a print job.
using System;
using System.IO;
using BlackIcePrinter;

namespace PXPrintBoot
{
    internal static class Program
    {
        private static int Main(string[] args)
        {
            if (args.Length < 1 || !File.Exists(args[0]))
            {
                Console.Error.WriteLine("usage: PXPrintBoot.exe <tiff file>");
                return 1;
            }

            string spool = PrinterSettings.SpoolFolder;
            Directory.CreateDirectory(spool);

            string name = Path.GetFileNameWithoutExtension(args[0]);
            string extension = Path.GetExtension(args[0]);
            string target = Path.Combine(spool, name + extension);
            for (int n = 1; File.Exists(target); n++) target = Path.Combine(spool, name + "-" + n + extension);

            // Written under a temporary name first, so the printer never takes a half-written file.
            File.Copy(args[0], target + ".tmp", true);
            File.Move(target + ".tmp", target);
            return 0;
        }
    }
}
