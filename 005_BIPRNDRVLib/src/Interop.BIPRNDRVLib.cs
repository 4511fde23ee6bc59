/*
 * Relays calls made on the _DBiPrnDrvEvents interface to .NET delegates, with one public delegate
 * field per event. Each interface method checks its matching field and, if it is set, invokes that
 * delegate with the same arguments in the same order; if the field is null the call is ignored.
 * The fields are public and start null, so whoever holds the instance attaches handlers by
 * assigning them. No order between events is enforced here.
 */
namespace BIPRNDRVLib{
    /// <summary>
    /// FHidden hides this type in type library views, and ClassInterfaceType.None means COM clients
    /// reach it only through the interfaces it implements, not through an automatic class
    /// interface.
    /// </summary>
    [System.Runtime.InteropServices.TypeLibType(System.Runtime.InteropServices.TypeLibTypeFlags.FHidden)]
    [System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)]
    public sealed class _DBiPrnDrvEvents_SinkHelper : _DBiPrnDrvEvents
    {
        /// <summary>
        /// Handler for StarDoc; a null field makes that event a no-op. The other delegate fields
        /// below follow the same one-field-per-event pattern.
        /// </summary>
        public _DBiPrnDrvEvents_StarDocEventHandler m_StarDocDelegate;
        
        public _DBiPrnDrvEvents_EndPageEventHandler m_EndPageDelegate;
        
        public _DBiPrnDrvEvents_EndDocEventHandler m_EndDocDelegate;
        
        public _DBiPrnDrvEvents_AbortEventHandler m_AbortDelegate;
        
        public _DBiPrnDrvEvents_StartPageEventHandler m_StartPageDelegate;
        
        /// <summary>
        /// Handler for MemoryImage; its image argument is passed by reference, so the handler can
        /// replace it and the caller sees the new value.
        /// </summary>
        public _DBiPrnDrvEvents_MemoryImageEventHandler m_MemoryImageDelegate;
        
        public _DBiPrnDrvEvents_ChangeDevmodeEventHandler m_ChangeDevmodeDelegate;
        
        public _DBiPrnDrvEvents_ErrorEventHandler m_ErrorDelegate;
        
        /// <summary>
        /// The Ex handlers receive printer name, job id and document name ahead of the event data.
        /// </summary>
        public _DBiPrnDrvEvents_StartDocExEventHandler m_StartDocExDelegate;
        
        public _DBiPrnDrvEvents_EndPageExEventHandler m_EndPageExDelegate;
        
        public _DBiPrnDrvEvents_EndDocExEventHandler m_EndDocExDelegate;
        
        public _DBiPrnDrvEvents_AbortExEventHandler m_AbortExDelegate;
        
        public _DBiPrnDrvEvents_StartPageExEventHandler m_StartPageExDelegate;
        
        public _DBiPrnDrvEvents_MemoryImageExEventHandler m_MemoryImageExDelegate;
        
        public _DBiPrnDrvEvents_ChangeDevmodeExEventHandler m_ChangeDevmodeExDelegate;
        
        public _DBiPrnDrvEvents_OCRDataEventHandler m_OCRDataDelegate;
        
        public _DBiPrnDrvEvents_TextDataEventHandler m_TextDataDelegate;
        
        /// <summary>
        /// Public int set to zero by the constructor; no member of this class reads or changes it
        /// afterwards.
        /// </summary>
        public int m_dwCookie;
        
        /// <summary>
        /// Forwards groupFileName unchanged; with no handler assigned, the call returns without
        /// effect.
        /// </summary>
        public void StarDoc(string groupFileName)
        {
            if ((m_StarDocDelegate != null))
            {
                m_StarDocDelegate(groupFileName);
            }
        }
        
        public void EndPage(string imageFileName)
        {
            if ((m_EndPageDelegate != null))
            {
                m_EndPageDelegate(imageFileName);
            }
        }
        
        public void EndDoc(string groupFileName)
        {
            if ((m_EndDocDelegate != null))
            {
                m_EndDocDelegate(groupFileName);
            }
        }
        
        /// <summary>
        /// Abort takes no arguments, so its handler receives none; AbortEx is the variant that
        /// reports printer, job and document.
        /// </summary>
        public void Abort()
        {
            if ((m_AbortDelegate != null))
            {
                m_AbortDelegate();
            }
        }
        
        /// <summary>
        /// pageNumber is forwarded as received with no range check, so zero or negative values
        /// reach the handler as they are.
        /// </summary>
        public void StartPage(int pageNumber)
        {
            if ((m_StartPageDelegate != null))
            {
                m_StartPageDelegate(pageNumber);
            }
        }
        
        /// <summary>
        /// Passing image by ref lets the handler swap the object; if no handler is set, image stays
        /// untouched. size is forwarded as given and is not checked against the object.
        /// </summary>
        public void MemoryImage(ref object image, int size)
        {
            if ((m_MemoryImageDelegate != null))
            {
                m_MemoryImageDelegate(ref image, size);
            }
        }
        
        /// <summary>
        /// devmode arrives as an int and is passed through unchanged; nothing here interprets it.
        /// </summary>
        public void ChangeDevmode(int devmode)
        {
            if ((m_ChangeDevmodeDelegate != null))
            {
                m_ChangeDevmodeDelegate(devmode);
            }
        }
        
        /// <summary>
        /// errorCode is forwarded unchanged; this class maps no codes to messages or exceptions.
        /// </summary>
        public void Error(int errorCode)
        {
            if ((m_ErrorDelegate != null))
            {
                m_ErrorDelegate(errorCode);
            }
        }
        
        public void StartDocEx(string printerName, int jobId, string documentName, string groupFileName)
        {
            if ((m_StartDocExDelegate != null))
            {
                m_StartDocExDelegate(printerName, jobId, documentName, groupFileName);
            }
        }
        
        /// <summary>
        /// Forwards all six arguments in declaration order; the delegate signature must match this
        /// order exactly, with pageNumber last.
        /// </summary>
        public void EndPageEx(string printerName, int jobId, string documentName, string imageFileName, string groupFileName, int pageNumber)
        {
            if ((m_EndPageExDelegate != null))
            {
                m_EndPageExDelegate(printerName, jobId, documentName, imageFileName, groupFileName, pageNumber);
            }
        }
        
        public void EndDocEx(string printerName, int jobId, string documentName, string imageFileName, string groupFileName)
        {
            if ((m_EndDocExDelegate != null))
            {
                m_EndDocExDelegate(printerName, jobId, documentName, imageFileName, groupFileName);
            }
        }
        
        public void AbortEx(string printerName, int jobId, string documentName)
        {
            if ((m_AbortExDelegate != null))
            {
                m_AbortExDelegate(printerName, jobId, documentName);
            }
        }
        
        public void StartPageEx(string printerName, int jobId, string documentName, string imageFileName, string groupFileName, int pageNumber)
        {
            if ((m_StartPageExDelegate != null))
            {
                m_StartPageExDelegate(printerName, jobId, documentName, imageFileName, groupFileName, pageNumber);
            }
        }
        
        /// <summary>
        /// Same by-reference image handling as MemoryImage, with printer, job and document values
        /// placed first.
        /// </summary>
        public void MemoryImageEx(string printerName, int jobId, string documentName, ref object image, int size)
        {
            if ((m_MemoryImageExDelegate != null))
            {
                m_MemoryImageExDelegate(printerName, jobId, documentName, ref image, size);
            }
        }
        
        public void ChangeDevmodeEx(string printerName, int jobId, string documentName, int devmode)
        {
            if ((m_ChangeDevmodeExDelegate != null))
            {
                m_ChangeDevmodeExDelegate(printerName, jobId, documentName, devmode);
            }
        }
        
        /// <summary>
        /// ocrDataType is passed as a raw int alongside the ocrData string; this class inspects
        /// neither.
        /// </summary>
        public void OCRData(string printerName, int jobId, string documentName, string ocrData, int ocrDataType)
        {
            if ((m_OCRDataDelegate != null))
            {
                m_OCRDataDelegate(printerName, jobId, documentName, ocrData, ocrDataType);
            }
        }
        
        /// <summary>
        /// Like every other event method, this invokes at most one delegate field, though that
        /// delegate may itself be multicast and call several handlers.
        /// </summary>
        public void TextData(string printerName, int jobId, string documentName, string text, int pageNumber)
        {
            if ((m_TextDataDelegate != null))
            {
                m_TextDataDelegate(printerName, jobId, documentName, text, pageNumber);
            }
        }
        
        /// <summary>
        /// Internal, so only code in this assembly can create the sink. All handler fields start
        /// null, so every event method is a no-op until a handler is assigned.
        /// </summary>
        internal _DBiPrnDrvEvents_SinkHelper()
        {
            m_dwCookie = 0;
            m_StarDocDelegate = null;
            m_EndPageDelegate = null;
            m_EndDocDelegate = null;
            m_AbortDelegate = null;
            m_StartPageDelegate = null;
            m_MemoryImageDelegate = null;
            m_ChangeDevmodeDelegate = null;
            m_ErrorDelegate = null;
            m_StartDocExDelegate = null;
            m_EndPageExDelegate = null;
            m_EndDocExDelegate = null;
            m_AbortExDelegate = null;
            m_StartPageExDelegate = null;
            m_MemoryImageExDelegate = null;
            m_ChangeDevmodeExDelegate = null;
            m_OCRDataDelegate = null;
            m_TextDataDelegate = null;
        }
    }
}
