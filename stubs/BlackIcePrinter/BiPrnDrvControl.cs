// Stand-in for the capture printer driver's control (the COM class behind 005's BIPRNDRVLib.BiPrnDrv).
// There is no COM here: the class carries the ProgId "BIPRNDRVLib.BiPrnDrv", so CreateObject finds it
// by that ProgId or by its full name, BlackIcePrinter.BiPrnDrvControl.
// StartCapture watches the spool folder (PrinterSettings.SpoolFolder); each document put there is
// printed as one job into PrinterSettings.OutputFolder: StarDoc(group file), StartPage(n) and
// EndPage(image file) for each page, then EndDoc(group file) once the PDF and the group file are
// written. Events are raised on the thread that called StartCapture when it has a message loop
// (its SynchronizationContext), as a control's events are.
using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.InteropServices;
using System.Threading;
using System.Windows.Forms;
using BIPRNDRVLib;

namespace BlackIcePrinter
{
    [ProgId("BIPRNDRVLib.BiPrnDrv")]
    [ClassInterface(ClassInterfaceType.None)]
    public class BiPrnDrvControl : BiPrnDrv
    {
        public event _DBiPrnDrvEvents_StarDocEventHandler StarDoc;
        public event _DBiPrnDrvEvents_EndPageEventHandler EndPage;
        public event _DBiPrnDrvEvents_EndDocEventHandler EndDoc;
        public event _DBiPrnDrvEvents_AbortEventHandler Abort;
        public event _DBiPrnDrvEvents_StartPageEventHandler StartPage;
        public event _DBiPrnDrvEvents_MemoryImageEventHandler MemoryImage;
        public event _DBiPrnDrvEvents_ChangeDevmodeEventHandler ChangeDevmode;
        public event _DBiPrnDrvEvents_ErrorEventHandler Error;
        public event _DBiPrnDrvEvents_StartDocExEventHandler StartDocEx;
        public event _DBiPrnDrvEvents_EndPageExEventHandler EndPageEx;
        public event _DBiPrnDrvEvents_EndDocExEventHandler EndDocEx;
        public event _DBiPrnDrvEvents_AbortExEventHandler AbortEx;
        public event _DBiPrnDrvEvents_StartPageExEventHandler StartPageEx;
        public event _DBiPrnDrvEvents_MemoryImageExEventHandler MemoryImageEx;
        public event _DBiPrnDrvEvents_ChangeDevmodeExEventHandler ChangeDevmodeEx;
        public event _DBiPrnDrvEvents_OCRDataEventHandler OCRData;
        public event _DBiPrnDrvEvents_TextDataEventHandler TextData;

        private readonly object pollLock = new object();
        private readonly Dictionary<string, string> lastSeen = new Dictionary<string, string>();
        private System.Threading.Timer timer;
        private SynchronizationContext eventContext;
        private string printerName = "";

        /// <summary>Folder watched for documents; set from the printer's settings.</summary>
        public string SpoolFolder { get; set; }

        /// <summary>Folder each job's PDF and group file are written to; set from the printer's settings.</summary>
        public string OutputFolder { get; set; }

        public BiPrnDrvControl()
        {
            SpoolFolder = PrinterSettings.SpoolFolder;
            OutputFolder = PrinterSettings.OutputFolder;
        }

        /// <summary>Makes the spool and output folders.</summary>
        public virtual void InitCapture()
        {
            Directory.CreateDirectory(SpoolFolder);
            Directory.CreateDirectory(OutputFolder);
        }

        /// <summary>
        /// Starts taking the documents of the spool folder as print jobs of PrinterName, whose name
        /// heads each group file. Returns 0 when capture runs, -1 when the folders cannot be made.
        /// MessagingInterfaceMethod is kept by the driver only: the events are the one way used here.
        /// </summary>
        public virtual short StartCapture(string PrinterName, int MessagingInterfaceMethod)
        {
            StopCapture();
            try
            {
                InitCapture();
            }
            catch (Exception)
            {
                return -1;
            }
            printerName = PrinterName ?? "";
            eventContext = SynchronizationContext.Current;
            timer = new System.Threading.Timer(Poll, null, 0, PrinterSettings.PollInterval);
            return 0;
        }

        public virtual void StopCapture()
        {
            System.Threading.Timer running = timer;
            timer = null;
            if (running != null) running.Dispose();
        }

        public virtual void AboutBox()
        {
            MessageBox.Show("Capture printer stand-in: prints the documents of " + SpoolFolder + " into " + OutputFolder + ".", printerName);
        }

        /// <summary>
        /// Takes each spool file whose size and time did not change since the last look (so it is
        /// written out), prints it and removes it from the spool.
        /// </summary>
        private void Poll(object state)
        {
            if (!Monitor.TryEnter(pollLock)) return;
            try
            {
                if (!Directory.Exists(SpoolFolder)) return;
                string[] files = Directory.GetFiles(SpoolFolder);
                Array.Sort(files, (a, b) => File.GetLastWriteTimeUtc(a).CompareTo(File.GetLastWriteTimeUtc(b)));
                HashSet<string> present = new HashSet<string>(files);
                foreach (string gone in new List<string>(lastSeen.Keys))
                    if (!present.Contains(gone)) lastSeen.Remove(gone);

                foreach (string file in files)
                {
                    if (timer == null) return;
                    string name = Path.GetFileName(file);
                    if (name.StartsWith("~") || name.EndsWith(".tmp", StringComparison.OrdinalIgnoreCase)) continue;
                    FileInfo info = new FileInfo(file);
                    string stamp = info.Length + "/" + info.LastWriteTimeUtc.Ticks;
                    string before;
                    if (!lastSeen.TryGetValue(file, out before) || before != stamp)
                    {
                        lastSeen[file] = stamp;
                        continue;
                    }
                    if (before == "printed") continue;
                    Print(file);
                    lastSeen[file] = "printed";
                    try { File.Delete(file); } catch (IOException) { } catch (UnauthorizedAccessException) { }
                }
            }
            catch (Exception)
            {
            }
            finally
            {
                Monitor.Exit(pollLock);
            }
        }

        /// <summary>Prints one document as one job and raises its events in order.</summary>
        private void Print(string documentPath)
        {
            Directory.CreateDirectory(OutputFolder);
            PrintJob job = new PrintJob(documentPath, OutputFolder);
            Raise(() => { if (StarDoc != null) StarDoc(job.GroupFilePath); });
            if (job.Render())
            {
                for (int page = 1; page <= job.PageCount; page++)
                {
                    int number = page;
                    Raise(() => { if (StartPage != null) StartPage(number); });
                    Raise(() => { if (EndPage != null) EndPage(job.ImageFilePath); });
                }
                try { job.WriteImageFile(); } catch (Exception) { job.PrintStatus = PrintJob.StatusFailed; }
            }
            job.WriteGroupFile(printerName);
            Raise(() => { if (EndDoc != null) EndDoc(job.GroupFilePath); });
        }

        private void Raise(Action raise)
        {
            SynchronizationContext context = eventContext;
            if (context != null) context.Send(_ => raise(), null);
            else raise();
        }
    }
}
