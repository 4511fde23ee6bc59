namespace BIPRNDRVLib
{
    using System;

    /// <summary>
    /// Rest of the event provider: the interface events map onto the add_ and remove_ methods,
    /// and Finalize unadvises every sink still connected and releases the connection point.
    /// </summary>
    internal sealed partial class _DBiPrnDrvEvents_EventProvider
    {
        event _DBiPrnDrvEvents_StarDocEventHandler _DBiPrnDrvEvents_Event.StarDoc { add { add_StarDoc(value); } remove { remove_StarDoc(value); } }
        event _DBiPrnDrvEvents_EndPageEventHandler _DBiPrnDrvEvents_Event.EndPage { add { add_EndPage(value); } remove { remove_EndPage(value); } }
        event _DBiPrnDrvEvents_EndDocEventHandler _DBiPrnDrvEvents_Event.EndDoc { add { add_EndDoc(value); } remove { remove_EndDoc(value); } }
        event _DBiPrnDrvEvents_AbortEventHandler _DBiPrnDrvEvents_Event.Abort { add { add_Abort(value); } remove { remove_Abort(value); } }
        event _DBiPrnDrvEvents_StartPageEventHandler _DBiPrnDrvEvents_Event.StartPage { add { add_StartPage(value); } remove { remove_StartPage(value); } }
        event _DBiPrnDrvEvents_MemoryImageEventHandler _DBiPrnDrvEvents_Event.MemoryImage { add { add_MemoryImage(value); } remove { remove_MemoryImage(value); } }
        event _DBiPrnDrvEvents_ChangeDevmodeEventHandler _DBiPrnDrvEvents_Event.ChangeDevmode { add { add_ChangeDevmode(value); } remove { remove_ChangeDevmode(value); } }
        event _DBiPrnDrvEvents_ErrorEventHandler _DBiPrnDrvEvents_Event.Error { add { add_Error(value); } remove { remove_Error(value); } }
        event _DBiPrnDrvEvents_StartDocExEventHandler _DBiPrnDrvEvents_Event.StartDocEx { add { add_StartDocEx(value); } remove { remove_StartDocEx(value); } }
        event _DBiPrnDrvEvents_EndPageExEventHandler _DBiPrnDrvEvents_Event.EndPageEx { add { add_EndPageEx(value); } remove { remove_EndPageEx(value); } }
        event _DBiPrnDrvEvents_EndDocExEventHandler _DBiPrnDrvEvents_Event.EndDocEx { add { add_EndDocEx(value); } remove { remove_EndDocEx(value); } }
        event _DBiPrnDrvEvents_AbortExEventHandler _DBiPrnDrvEvents_Event.AbortEx { add { add_AbortEx(value); } remove { remove_AbortEx(value); } }
        event _DBiPrnDrvEvents_StartPageExEventHandler _DBiPrnDrvEvents_Event.StartPageEx { add { add_StartPageEx(value); } remove { remove_StartPageEx(value); } }
        event _DBiPrnDrvEvents_MemoryImageExEventHandler _DBiPrnDrvEvents_Event.MemoryImageEx { add { add_MemoryImageEx(value); } remove { remove_MemoryImageEx(value); } }
        event _DBiPrnDrvEvents_ChangeDevmodeExEventHandler _DBiPrnDrvEvents_Event.ChangeDevmodeEx { add { add_ChangeDevmodeEx(value); } remove { remove_ChangeDevmodeEx(value); } }
        event _DBiPrnDrvEvents_OCRDataEventHandler _DBiPrnDrvEvents_Event.OCRData { add { add_OCRData(value); } remove { remove_OCRData(value); } }
        event _DBiPrnDrvEvents_TextDataEventHandler _DBiPrnDrvEvents_Event.TextData { add { add_TextData(value); } remove { remove_TextData(value); } }

        public void Finalize()
        {
            lock (this)
            {
                if (m_ConnectionPoint != null)
                {
                    foreach (_DBiPrnDrvEvents_SinkHelper helper in m_aEventSinkHelpers)
                    {
                        m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                    }
                    System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                    m_ConnectionPoint = null;
                    m_aEventSinkHelpers = null;
                }
            }
        }
    }
}
