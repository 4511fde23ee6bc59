namespace BIPRNDRVLib
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// Interface by which callers name the capture control; CoClass points a new of it at
    /// BiPrnDrvClass. It joins the dispatch interface with the events of _DBiPrnDrvEvents.
    /// </summary>
    [ComImport]
    [Guid("8FE2BEA5-0F7F-4758-B6A4-68F86C74AA2D")]
    [CoClass(typeof(BiPrnDrvClass))]
    public interface BiPrnDrv : _DBiPrnDrv, _DBiPrnDrvEvents_Event
    {
    }

    /// <summary>
    /// Managed events of the _DBiPrnDrvEvents source interface; _DBiPrnDrvEvents_EventProvider
    /// connects each handler to the component's connection point.
    /// </summary>
    [ComEventInterface(typeof(_DBiPrnDrvEvents), typeof(_DBiPrnDrvEvents_EventProvider))]
    [TypeLibType(TypeLibTypeFlags.FHidden)]
    [ComVisible(false)]
    public interface _DBiPrnDrvEvents_Event
    {
        event _DBiPrnDrvEvents_StarDocEventHandler StarDoc;
        event _DBiPrnDrvEvents_EndPageEventHandler EndPage;
        event _DBiPrnDrvEvents_EndDocEventHandler EndDoc;
        event _DBiPrnDrvEvents_AbortEventHandler Abort;
        event _DBiPrnDrvEvents_StartPageEventHandler StartPage;
        event _DBiPrnDrvEvents_MemoryImageEventHandler MemoryImage;
        event _DBiPrnDrvEvents_ChangeDevmodeEventHandler ChangeDevmode;
        event _DBiPrnDrvEvents_ErrorEventHandler Error;
        event _DBiPrnDrvEvents_StartDocExEventHandler StartDocEx;
        event _DBiPrnDrvEvents_EndPageExEventHandler EndPageEx;
        event _DBiPrnDrvEvents_EndDocExEventHandler EndDocEx;
        event _DBiPrnDrvEvents_AbortExEventHandler AbortEx;
        event _DBiPrnDrvEvents_StartPageExEventHandler StartPageEx;
        event _DBiPrnDrvEvents_MemoryImageExEventHandler MemoryImageEx;
        event _DBiPrnDrvEvents_ChangeDevmodeExEventHandler ChangeDevmodeEx;
        event _DBiPrnDrvEvents_OCRDataEventHandler OCRData;
        event _DBiPrnDrvEvents_TextDataEventHandler TextData;
    }

    /// <summary>
    /// The events of BiPrnDrvClass, which the runtime routes through the event provider.
    /// </summary>
    public partial class BiPrnDrvClass
    {
        public virtual extern event _DBiPrnDrvEvents_StarDocEventHandler StarDoc;
        public virtual extern event _DBiPrnDrvEvents_EndPageEventHandler EndPage;
        public virtual extern event _DBiPrnDrvEvents_EndDocEventHandler EndDoc;
        public virtual extern event _DBiPrnDrvEvents_AbortEventHandler Abort;
        public virtual extern event _DBiPrnDrvEvents_StartPageEventHandler StartPage;
        public virtual extern event _DBiPrnDrvEvents_MemoryImageEventHandler MemoryImage;
        public virtual extern event _DBiPrnDrvEvents_ChangeDevmodeEventHandler ChangeDevmode;
        public virtual extern event _DBiPrnDrvEvents_ErrorEventHandler Error;
        public virtual extern event _DBiPrnDrvEvents_StartDocExEventHandler StartDocEx;
        public virtual extern event _DBiPrnDrvEvents_EndPageExEventHandler EndPageEx;
        public virtual extern event _DBiPrnDrvEvents_EndDocExEventHandler EndDocEx;
        public virtual extern event _DBiPrnDrvEvents_AbortExEventHandler AbortEx;
        public virtual extern event _DBiPrnDrvEvents_StartPageExEventHandler StartPageEx;
        public virtual extern event _DBiPrnDrvEvents_MemoryImageExEventHandler MemoryImageEx;
        public virtual extern event _DBiPrnDrvEvents_ChangeDevmodeExEventHandler ChangeDevmodeEx;
        public virtual extern event _DBiPrnDrvEvents_OCRDataEventHandler OCRData;
        public virtual extern event _DBiPrnDrvEvents_TextDataEventHandler TextData;
    }
}
