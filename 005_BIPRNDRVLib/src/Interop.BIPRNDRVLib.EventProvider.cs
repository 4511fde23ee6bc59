/*
 * Connects .NET event handlers to a COM object's outgoing event interface through the COM
 * connection-point protocol. The constructor keeps the object's IConnectionPointContainer. The
 * first add_ method looks up the connection point (Init) and creates a shared list of sink
 * helpers. Each add_ call creates a new _DBiPrnDrvEvents_SinkHelper, advises it on that one
 * connection point, stores the handler in the helper's field for that event, and keeps the
 * returned cookie. Each remove_ call finds the first helper holding an equal handler, unadvises it
 * by cookie, and releases the connection point once the shared list becomes empty. All add and
 * remove calls lock on the instance.
 */
namespace BIPRNDRVLib
{
    using System;
    using System.Runtime.InteropServices;

    internal sealed partial class _DBiPrnDrvEvents_EventProvider : BIPRNDRVLib._DBiPrnDrvEvents_Event, IDisposable
    {
        /// <summary>
        /// Set once by the constructor and used only by Init to look up the connection point; it is
        /// never released or cleared here.
        /// </summary>
        private System.Runtime.InteropServices.ComTypes.IConnectionPointContainer m_ConnectionPointContainer;
        /// <summary>
        /// One entry per live subscription, across all event kinds together. It is null before the
        /// first add and again after the last subscription is removed, and it is always null or
        /// non-null together with m_ConnectionPoint.
        /// </summary>
        private System.Collections.ArrayList m_aEventSinkHelpers;
        /// <summary>
        /// A null value here means "not connected": every add_ method uses it as the trigger to run
        /// Init, and every remove_ method releases and clears it once the last helper goes.
        /// </summary>
        private System.Runtime.InteropServices.ComTypes.IConnectionPoint m_ConnectionPoint;

        /// <summary>
        /// Runs only from an add_ method while m_ConnectionPoint is null, and must finish before
        /// the first Advise. It leaves a connection point and an empty list, ready for the helper
        /// that the caller adds next.
        /// </summary>
        private void Init()
        {
            System.Runtime.InteropServices.ComTypes.IConnectionPoint tmp = null;
            // Identifies the event interface whose connection point is requested; the COM object
            // must expose a connection point for exactly this interface, or the lookup below
            // fails.
            Guid tmpGuid = new Guid(new byte[] { 0xcb, 0x4e, 0xe1, 0x68, 0xd9, 20, 0x9d, 0x4c, 0x94, 0x70, 0xc0, 0x53, 0x48, 0xfe, 0xd4, 0xcc });
            // The ref parameter follows the COM signature, which passes the interface ID by
            // pointer. A failure surfaces as an exception, so the assignments below are skipped.
            m_ConnectionPointContainer.FindConnectionPoint(ref tmpGuid, out tmp);

            // Assigned only after the lookup returns, so a failed lookup leaves the field null and
            // the next add_ call tries Init again.
            m_ConnectionPoint = tmp;

            // A fresh list each time the connection is set up. The previous list was already set
            // to null by the last removal, so no helpers are lost here.
            m_aEventSinkHelpers = new System.Collections.ArrayList();

        }
        /// <summary>
        /// Each call creates its own sink and its own COM connection, even for a handler already
        /// added. Example: adding two handlers gives two Advise calls, two cookies and a list of
        /// length 2.
        /// </summary>
        public void add_StarDoc(_DBiPrnDrvEvents_StarDocEventHandler handler)
        {
            // The lock makes the null check, Init, Advise and list update one step relative to
            // every other add_ and remove_ call on this instance, because they all share the same
            // connection point and list.
            lock (this)
            {
                if (m_ConnectionPoint == null)
                {
                    // Lazy connection: nothing is requested from the COM object until the first
                    // handler of any event kind is added.
                    Init();
                }
                _DBiPrnDrvEvents_SinkHelper _DBiPrnDrvEvents_SinkHelper = new _DBiPrnDrvEvents_SinkHelper();
                int cookie = 0;
                // Advise hands the helper to the COM connection point as the event sink and
                // returns a cookie that identifies this one connection.
                m_ConnectionPoint.Advise(_DBiPrnDrvEvents_SinkHelper, out cookie);
                // Unadvise needs this cookie later; it is the only link from the helper back to
                // its COM connection.
                _DBiPrnDrvEvents_SinkHelper.m_dwCookie = cookie;
                // Only the StarDoc field is assigned on this helper, which is how remove_StarDoc
                // tells its own subscriptions apart from those of other events in the shared list.
                _DBiPrnDrvEvents_SinkHelper.m_StarDocDelegate = handler;
                // Reached only if Advise returned normally. If Advise throws, the list stays
                // unchanged, but a connection point set up by Init stays in place.
                m_aEventSinkHelpers.Add(_DBiPrnDrvEvents_SinkHelper);
            }
        }

        /// <summary>
        /// Searches the shared list for the first helper whose StarDoc delegate equals the handler.
        /// If no handler was ever added, or this one is unknown, nothing changes and no exception
        /// is thrown.
        /// </summary>
        public void remove_StarDoc(_DBiPrnDrvEvents_StarDocEventHandler handler)
        {
            lock (this)
            {
                // Null means there are no subscriptions of any kind, so there is nothing to
                // remove.
                if (m_aEventSinkHelpers != null)
                {
                    // The count is taken before removal. The loop stops right after the one
                    // RemoveAt, so the shifted indexes that follow are never read.
                    int count = m_aEventSinkHelpers.Count;
                    for (int index = 0; index < count; index++)
                    {
                        _DBiPrnDrvEvents_SinkHelper _DBiPrnDrvEvents_SinkHelper = (_DBiPrnDrvEvents_SinkHelper)m_aEventSinkHelpers[index];
                        // The null test skips helpers created for other events. Delegate equality
                        // compares the target and the method, so a new delegate built from the
                        // same method and object still matches.
                        if (_DBiPrnDrvEvents_SinkHelper.m_StarDocDelegate != null && _DBiPrnDrvEvents_SinkHelper.m_StarDocDelegate.Equals(handler))
                        {
                            // The helper leaves the list before Unadvise runs; the list change
                            // happens even if the COM call then fails.
                            m_aEventSinkHelpers.RemoveAt(index);
                            m_ConnectionPoint.Unadvise(_DBiPrnDrvEvents_SinkHelper.m_dwCookie);
                            // count is the size before removal, so a value of 1 means the list is
                            // now empty. Example: with [StarDoc] the connection is released; with
                            // [StarDoc, EndPage] count is 2 and the connection stays open for
                            // EndPage.
                            if (count <= 1)
                            {
                                // Drops this wrapper's reference to the connection point once no
                                // helper is advised on it.
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                // Clearing both fields restores the "not connected" state: the
                                // next add_ runs Init again, and remove_ calls return early.
                                m_ConnectionPoint = null;
                                m_aEventSinkHelpers = null;
                            }
                            // Only one subscription is removed per call, so a handler added twice
                            // must be removed twice.
                            break;
                        }
                    }
                }
            }

        }


        /// <summary>
        /// Works like add_StarDoc, but keeps the handler in m_EndPageDelegate. While any
        /// subscription exists, m_ConnectionPoint is set, so this reuses the existing connection
        /// and skips Init.
        /// </summary>
        public void add_EndPage(_DBiPrnDrvEvents_EndPageEventHandler handler)
        {
            lock (this)
            {
                if (m_ConnectionPoint == null)
                {
                    Init();
                }
                _DBiPrnDrvEvents_SinkHelper _DBiPrnDrvEvents_SinkHelper = new _DBiPrnDrvEvents_SinkHelper();
                int cookie = 0;
                m_ConnectionPoint.Advise(_DBiPrnDrvEvents_SinkHelper, out cookie);
                _DBiPrnDrvEvents_SinkHelper.m_dwCookie = cookie;
                // The field for this event is the only one assigned on this helper; remove_EndPage
                // matches on it alone.
                _DBiPrnDrvEvents_SinkHelper.m_EndPageDelegate = handler;
                m_aEventSinkHelpers.Add(_DBiPrnDrvEvents_SinkHelper);
            }
        }

        /// <summary>
        /// Works like remove_StarDoc, matching on m_EndPageDelegate. The last-subscriber test
        /// counts helpers of every event kind, not just EndPage ones.
        /// </summary>
        public void remove_EndPage(_DBiPrnDrvEvents_EndPageEventHandler handler)
        {
            lock (this)
            {
                if (m_aEventSinkHelpers != null)
                {
                    int count = m_aEventSinkHelpers.Count;
                    for (int index = 0; index < count; index++)
                    {
                        _DBiPrnDrvEvents_SinkHelper _DBiPrnDrvEvents_SinkHelper = (_DBiPrnDrvEvents_SinkHelper)m_aEventSinkHelpers[index];
                        if (_DBiPrnDrvEvents_SinkHelper.m_EndPageDelegate != null && _DBiPrnDrvEvents_SinkHelper.m_EndPageDelegate.Equals(handler))
                        {
                            m_aEventSinkHelpers.RemoveAt(index);
                            m_ConnectionPoint.Unadvise(_DBiPrnDrvEvents_SinkHelper.m_dwCookie);
                            // Example: with the list [EndPage, Error], removing the EndPage
                            // handler starts with count 2, so the connection stays open for the
                            // Error helper.
                            if (count <= 1)
                            {
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                m_ConnectionPoint = null;
                                m_aEventSinkHelpers = null;
                            }
                            break;
                        }
                    }
                }
            }

        }


        /// <summary>
        /// Works like add_StarDoc for EndDoc. Adding the same handler twice advises twice and
        /// leaves two list entries with different cookies.
        /// </summary>
        public void add_EndDoc(_DBiPrnDrvEvents_EndDocEventHandler handler)
        {
            lock (this)
            {
                if (m_ConnectionPoint == null)
                {
                    Init();
                }
                _DBiPrnDrvEvents_SinkHelper _DBiPrnDrvEvents_SinkHelper = new _DBiPrnDrvEvents_SinkHelper();
                int cookie = 0;
                m_ConnectionPoint.Advise(_DBiPrnDrvEvents_SinkHelper, out cookie);
                _DBiPrnDrvEvents_SinkHelper.m_dwCookie = cookie;
                // remove_EndDoc matches on this field only.
                _DBiPrnDrvEvents_SinkHelper.m_EndDocDelegate = handler;
                m_aEventSinkHelpers.Add(_DBiPrnDrvEvents_SinkHelper);
            }
        }

        /// <summary>
        /// With duplicates, each call removes only the earliest matching EndDoc helper, in the
        /// order the handlers were added.
        /// </summary>
        public void remove_EndDoc(_DBiPrnDrvEvents_EndDocEventHandler handler)
        {
            lock (this)
            {
                if (m_aEventSinkHelpers != null)
                {
                    int count = m_aEventSinkHelpers.Count;
                    for (int index = 0; index < count; index++)
                    {
                        _DBiPrnDrvEvents_SinkHelper _DBiPrnDrvEvents_SinkHelper = (_DBiPrnDrvEvents_SinkHelper)m_aEventSinkHelpers[index];
                        if (_DBiPrnDrvEvents_SinkHelper.m_EndDocDelegate != null && _DBiPrnDrvEvents_SinkHelper.m_EndDocDelegate.Equals(handler))
                        {
                            m_aEventSinkHelpers.RemoveAt(index);
                            m_ConnectionPoint.Unadvise(_DBiPrnDrvEvents_SinkHelper.m_dwCookie);
                            // True only when the removed EndDoc helper was the last entry of any
                            // kind.
                            if (count <= 1)
                            {
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                m_ConnectionPoint = null;
                                m_aEventSinkHelpers = null;
                            }
                            break;
                        }
                    }
                }
            }

        }


        /// <summary>
        /// Works like add_StarDoc for Abort. An exception from Init or Advise propagates out of the
        /// method; the lock is released, and no helper is added to the list.
        /// </summary>
        public void add_Abort(_DBiPrnDrvEvents_AbortEventHandler handler)
        {
            lock (this)
            {
                if (m_ConnectionPoint == null)
                {
                    Init();
                }
                _DBiPrnDrvEvents_SinkHelper _DBiPrnDrvEvents_SinkHelper = new _DBiPrnDrvEvents_SinkHelper();
                int cookie = 0;
                m_ConnectionPoint.Advise(_DBiPrnDrvEvents_SinkHelper, out cookie);
                _DBiPrnDrvEvents_SinkHelper.m_dwCookie = cookie;
                // The helper can be found later only through this field and the cookie stored
                // above.
                _DBiPrnDrvEvents_SinkHelper.m_AbortDelegate = handler;
                m_aEventSinkHelpers.Add(_DBiPrnDrvEvents_SinkHelper);
            }
        }

        /// <summary>
        /// Works like remove_StarDoc, matching on m_AbortDelegate. Passing a handler that was never
        /// added leaves the list and the connection untouched.
        /// </summary>
        public void remove_Abort(_DBiPrnDrvEvents_AbortEventHandler handler)
        {
            lock (this)
            {
                if (m_aEventSinkHelpers != null)
                {
                    int count = m_aEventSinkHelpers.Count;
                    for (int index = 0; index < count; index++)
                    {
                        _DBiPrnDrvEvents_SinkHelper _DBiPrnDrvEvents_SinkHelper = (_DBiPrnDrvEvents_SinkHelper)m_aEventSinkHelpers[index];
                        if (_DBiPrnDrvEvents_SinkHelper.m_AbortDelegate != null && _DBiPrnDrvEvents_SinkHelper.m_AbortDelegate.Equals(handler))
                        {
                            m_aEventSinkHelpers.RemoveAt(index);
                            m_ConnectionPoint.Unadvise(_DBiPrnDrvEvents_SinkHelper.m_dwCookie);
                            // count still holds the size from before RemoveAt, so this is the test
                            // for the list now being empty.
                            if (count <= 1)
                            {
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                m_ConnectionPoint = null;
                                m_aEventSinkHelpers = null;
                            }
                            break;
                        }
                    }
                }
            }

        }


        /// <summary>
        /// Works like add_StarDoc for StartPage; each subscription gets its own helper and its own
        /// cookie.
        /// </summary>
        public void add_StartPage(_DBiPrnDrvEvents_StartPageEventHandler handler)
        {
            lock (this)
            {
                if (m_ConnectionPoint == null)
                {
                    Init();
                }
                _DBiPrnDrvEvents_SinkHelper _DBiPrnDrvEvents_SinkHelper = new _DBiPrnDrvEvents_SinkHelper();
                int cookie = 0;
                m_ConnectionPoint.Advise(_DBiPrnDrvEvents_SinkHelper, out cookie);
                _DBiPrnDrvEvents_SinkHelper.m_dwCookie = cookie;
                // remove_StartPage identifies the subscription by this field.
                _DBiPrnDrvEvents_SinkHelper.m_StartPageDelegate = handler;
                m_aEventSinkHelpers.Add(_DBiPrnDrvEvents_SinkHelper);
            }
        }

        /// <summary>
        /// Works like remove_StartPage's siblings: RemoveAt shifts later entries down, so the break
        /// right after it keeps the loop from reading past the shortened list.
        /// </summary>
        public void remove_StartPage(_DBiPrnDrvEvents_StartPageEventHandler handler)
        {
            lock (this)
            {
                if (m_aEventSinkHelpers != null)
                {
                    int count = m_aEventSinkHelpers.Count;
                    for (int index = 0; index < count; index++)
                    {
                        _DBiPrnDrvEvents_SinkHelper _DBiPrnDrvEvents_SinkHelper = (_DBiPrnDrvEvents_SinkHelper)m_aEventSinkHelpers[index];
                        if (_DBiPrnDrvEvents_SinkHelper.m_StartPageDelegate != null && _DBiPrnDrvEvents_SinkHelper.m_StartPageDelegate.Equals(handler))
                        {
                            m_aEventSinkHelpers.RemoveAt(index);
                            m_ConnectionPoint.Unadvise(_DBiPrnDrvEvents_SinkHelper.m_dwCookie);
                            // Releasing the connection happens only when the last helper of any
                            // kind is gone.
                            if (count <= 1)
                            {
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                m_ConnectionPoint = null;
                                m_aEventSinkHelpers = null;
                            }
                            break;
                        }
                    }
                }
            }

        }


        /// <summary>
        /// Works like add_StarDoc for MemoryImage, reusing the shared connection point and list.
        /// </summary>
        public void add_MemoryImage(_DBiPrnDrvEvents_MemoryImageEventHandler handler)
        {
            lock (this)
            {
                if (m_ConnectionPoint == null)
                {
                    Init();
                }
                _DBiPrnDrvEvents_SinkHelper _DBiPrnDrvEvents_SinkHelper = new _DBiPrnDrvEvents_SinkHelper();
                int cookie = 0;
                m_ConnectionPoint.Advise(_DBiPrnDrvEvents_SinkHelper, out cookie);
                _DBiPrnDrvEvents_SinkHelper.m_dwCookie = cookie;
                // remove_MemoryImage matches on this field only.
                _DBiPrnDrvEvents_SinkHelper.m_MemoryImageDelegate = handler;
                m_aEventSinkHelpers.Add(_DBiPrnDrvEvents_SinkHelper);
            }
        }

        /// <summary>
        /// Works like remove_StarDoc, matching on m_MemoryImageDelegate; at most one helper is
        /// removed per call.
        /// </summary>
        public void remove_MemoryImage(_DBiPrnDrvEvents_MemoryImageEventHandler handler)
        {
            lock (this)
            {
                if (m_aEventSinkHelpers != null)
                {
                    int count = m_aEventSinkHelpers.Count;
                    for (int index = 0; index < count; index++)
                    {
                        _DBiPrnDrvEvents_SinkHelper _DBiPrnDrvEvents_SinkHelper = (_DBiPrnDrvEvents_SinkHelper)m_aEventSinkHelpers[index];
                        if (_DBiPrnDrvEvents_SinkHelper.m_MemoryImageDelegate != null && _DBiPrnDrvEvents_SinkHelper.m_MemoryImageDelegate.Equals(handler))
                        {
                            m_aEventSinkHelpers.RemoveAt(index);
                            m_ConnectionPoint.Unadvise(_DBiPrnDrvEvents_SinkHelper.m_dwCookie);
                            // true only when no other subscriptions of any event kind remain.
                            if (count <= 1)
                            {
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                m_ConnectionPoint = null;
                                m_aEventSinkHelpers = null;
                            }
                            break;
                        }
                    }
                }
            }

        }


        /// <summary>
        /// Works like add_StarDoc for ChangeDevmode.
        /// </summary>
        public void add_ChangeDevmode(_DBiPrnDrvEvents_ChangeDevmodeEventHandler handler)
        {
            lock (this)
            {
                if (m_ConnectionPoint == null)
                {
                    Init();
                }
                _DBiPrnDrvEvents_SinkHelper _DBiPrnDrvEvents_SinkHelper = new _DBiPrnDrvEvents_SinkHelper();
                int cookie = 0;
                m_ConnectionPoint.Advise(_DBiPrnDrvEvents_SinkHelper, out cookie);
                _DBiPrnDrvEvents_SinkHelper.m_dwCookie = cookie;
                // remove_ChangeDevmode matches on this field only.
                _DBiPrnDrvEvents_SinkHelper.m_ChangeDevmodeDelegate = handler;
                m_aEventSinkHelpers.Add(_DBiPrnDrvEvents_SinkHelper);
            }
        }

        /// <summary>
        /// Works like remove_StarDoc, matching on m_ChangeDevmodeDelegate and then unadvising by
        /// that helper's own cookie.
        /// </summary>
        public void remove_ChangeDevmode(_DBiPrnDrvEvents_ChangeDevmodeEventHandler handler)
        {
            lock (this)
            {
                if (m_aEventSinkHelpers != null)
                {
                    int count = m_aEventSinkHelpers.Count;
                    for (int index = 0; index < count; index++)
                    {
                        _DBiPrnDrvEvents_SinkHelper _DBiPrnDrvEvents_SinkHelper = (_DBiPrnDrvEvents_SinkHelper)m_aEventSinkHelpers[index];
                        if (_DBiPrnDrvEvents_SinkHelper.m_ChangeDevmodeDelegate != null && _DBiPrnDrvEvents_SinkHelper.m_ChangeDevmodeDelegate.Equals(handler))
                        {
                            m_aEventSinkHelpers.RemoveAt(index);
                            m_ConnectionPoint.Unadvise(_DBiPrnDrvEvents_SinkHelper.m_dwCookie);
                            // The connection is released only when the list is empty after this
                            // removal.
                            if (count <= 1)
                            {
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                m_ConnectionPoint = null;
                                m_aEventSinkHelpers = null;
                            }
                            break;
                        }
                    }
                }
            }

        }


        /// <summary>
        /// Works like add_StarDoc for Error; the helper is added to the list only after Advise
        /// returns its cookie.
        /// </summary>
        public void add_Error(_DBiPrnDrvEvents_ErrorEventHandler handler)
        {
            lock (this)
            {
                if (m_ConnectionPoint == null)
                {
                    Init();
                }
                _DBiPrnDrvEvents_SinkHelper _DBiPrnDrvEvents_SinkHelper = new _DBiPrnDrvEvents_SinkHelper();
                int cookie = 0;
                m_ConnectionPoint.Advise(_DBiPrnDrvEvents_SinkHelper, out cookie);
                _DBiPrnDrvEvents_SinkHelper.m_dwCookie = cookie;
                // remove_Error matches on this field only.
                _DBiPrnDrvEvents_SinkHelper.m_ErrorDelegate = handler;
                m_aEventSinkHelpers.Add(_DBiPrnDrvEvents_SinkHelper);
            }
        }

        /// <summary>
        /// Works like remove_StarDoc, matching on m_ErrorDelegate.
        /// </summary>
        public void remove_Error(_DBiPrnDrvEvents_ErrorEventHandler handler)
        {
            lock (this)
            {
                if (m_aEventSinkHelpers != null)
                {
                    int count = m_aEventSinkHelpers.Count;
                    for (int index = 0; index < count; index++)
                    {
                        _DBiPrnDrvEvents_SinkHelper _DBiPrnDrvEvents_SinkHelper = (_DBiPrnDrvEvents_SinkHelper)m_aEventSinkHelpers[index];
                        if (_DBiPrnDrvEvents_SinkHelper.m_ErrorDelegate != null && _DBiPrnDrvEvents_SinkHelper.m_ErrorDelegate.Equals(handler))
                        {
                            m_aEventSinkHelpers.RemoveAt(index);
                            m_ConnectionPoint.Unadvise(_DBiPrnDrvEvents_SinkHelper.m_dwCookie);
                            // Example: with the single entry [Error], count is 1, so the
                            // connection point is released and both fields are cleared.
                            if (count <= 1)
                            {
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                m_ConnectionPoint = null;
                                m_aEventSinkHelpers = null;
                            }
                            break;
                        }
                    }
                }
            }

        }


        /// <summary>
        /// Works like add_StarDoc for StartDocEx, a separate event from StarDoc with its own
        /// delegate field.
        /// </summary>
        public void add_StartDocEx(_DBiPrnDrvEvents_StartDocExEventHandler handler)
        {
            lock (this)
            {
                if (m_ConnectionPoint == null)
                {
                    Init();
                }
                _DBiPrnDrvEvents_SinkHelper _DBiPrnDrvEvents_SinkHelper = new _DBiPrnDrvEvents_SinkHelper();
                int cookie = 0;
                m_ConnectionPoint.Advise(_DBiPrnDrvEvents_SinkHelper, out cookie);
                _DBiPrnDrvEvents_SinkHelper.m_dwCookie = cookie;
                // remove_StartDocEx matches on this field only, so StarDoc subscriptions are never
                // affected.
                _DBiPrnDrvEvents_SinkHelper.m_StartDocExDelegate = handler;
                m_aEventSinkHelpers.Add(_DBiPrnDrvEvents_SinkHelper);
            }
        }

        /// <summary>
        /// Works like remove_StarDoc, matching on m_StartDocExDelegate.
        /// </summary>
        public void remove_StartDocEx(_DBiPrnDrvEvents_StartDocExEventHandler handler)
        {
            lock (this)
            {
                if (m_aEventSinkHelpers != null)
                {
                    int count = m_aEventSinkHelpers.Count;
                    for (int index = 0; index < count; index++)
                    {
                        _DBiPrnDrvEvents_SinkHelper _DBiPrnDrvEvents_SinkHelper = (_DBiPrnDrvEvents_SinkHelper)m_aEventSinkHelpers[index];
                        if (_DBiPrnDrvEvents_SinkHelper.m_StartDocExDelegate != null && _DBiPrnDrvEvents_SinkHelper.m_StartDocExDelegate.Equals(handler))
                        {
                            m_aEventSinkHelpers.RemoveAt(index);
                            m_ConnectionPoint.Unadvise(_DBiPrnDrvEvents_SinkHelper.m_dwCookie);
                            // The shared list size from before removal decides whether the
                            // connection is released.
                            if (count <= 1)
                            {
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                m_ConnectionPoint = null;
                                m_aEventSinkHelpers = null;
                            }
                            break;
                        }
                    }
                }
            }

        }


        /// <summary>
        /// Works like add_StarDoc for EndPageEx, kept apart from EndPage by its own delegate field.
        /// </summary>
        public void add_EndPageEx(_DBiPrnDrvEvents_EndPageExEventHandler handler)
        {
            lock (this)
            {
                if (m_ConnectionPoint == null)
                {
                    Init();
                }
                _DBiPrnDrvEvents_SinkHelper _DBiPrnDrvEvents_SinkHelper = new _DBiPrnDrvEvents_SinkHelper();
                int cookie = 0;
                m_ConnectionPoint.Advise(_DBiPrnDrvEvents_SinkHelper, out cookie);
                _DBiPrnDrvEvents_SinkHelper.m_dwCookie = cookie;
                // remove_EndPageEx matches on this field only.
                _DBiPrnDrvEvents_SinkHelper.m_EndPageExDelegate = handler;
                m_aEventSinkHelpers.Add(_DBiPrnDrvEvents_SinkHelper);
            }
        }

        /// <summary>
        /// Works like remove_StarDoc, matching on m_EndPageExDelegate; a handler that was never
        /// added changes nothing.
        /// </summary>
        public void remove_EndPageEx(_DBiPrnDrvEvents_EndPageExEventHandler handler)
        {
            lock (this)
            {
                if (m_aEventSinkHelpers != null)
                {
                    int count = m_aEventSinkHelpers.Count;
                    for (int index = 0; index < count; index++)
                    {
                        _DBiPrnDrvEvents_SinkHelper _DBiPrnDrvEvents_SinkHelper = (_DBiPrnDrvEvents_SinkHelper)m_aEventSinkHelpers[index];
                        if (_DBiPrnDrvEvents_SinkHelper.m_EndPageExDelegate != null && _DBiPrnDrvEvents_SinkHelper.m_EndPageExDelegate.Equals(handler))
                        {
                            m_aEventSinkHelpers.RemoveAt(index);
                            m_ConnectionPoint.Unadvise(_DBiPrnDrvEvents_SinkHelper.m_dwCookie);
                            // Triggers the release only when this was the last helper left.
                            if (count <= 1)
                            {
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                m_ConnectionPoint = null;
                                m_aEventSinkHelpers = null;
                            }
                            break;
                        }
                    }
                }
            }

        }


        /// <summary>
        /// Works like add_StarDoc for EndDocEx.
        /// </summary>
        public void add_EndDocEx(_DBiPrnDrvEvents_EndDocExEventHandler handler)
        {
            lock (this)
            {
                if (m_ConnectionPoint == null)
                {
                    Init();
                }
                _DBiPrnDrvEvents_SinkHelper _DBiPrnDrvEvents_SinkHelper = new _DBiPrnDrvEvents_SinkHelper();
                int cookie = 0;
                m_ConnectionPoint.Advise(_DBiPrnDrvEvents_SinkHelper, out cookie);
                _DBiPrnDrvEvents_SinkHelper.m_dwCookie = cookie;
                // remove_EndDocEx matches on this field only.
                _DBiPrnDrvEvents_SinkHelper.m_EndDocExDelegate = handler;
                m_aEventSinkHelpers.Add(_DBiPrnDrvEvents_SinkHelper);
            }
        }

        /// <summary>
        /// Works like remove_StarDoc, matching on m_EndDocExDelegate and removing only the first
        /// match.
        /// </summary>
        public void remove_EndDocEx(_DBiPrnDrvEvents_EndDocExEventHandler handler)
        {
            lock (this)
            {
                if (m_aEventSinkHelpers != null)
                {
                    int count = m_aEventSinkHelpers.Count;
                    for (int index = 0; index < count; index++)
                    {
                        _DBiPrnDrvEvents_SinkHelper _DBiPrnDrvEvents_SinkHelper = (_DBiPrnDrvEvents_SinkHelper)m_aEventSinkHelpers[index];
                        if (_DBiPrnDrvEvents_SinkHelper.m_EndDocExDelegate != null && _DBiPrnDrvEvents_SinkHelper.m_EndDocExDelegate.Equals(handler))
                        {
                            m_aEventSinkHelpers.RemoveAt(index);
                            m_ConnectionPoint.Unadvise(_DBiPrnDrvEvents_SinkHelper.m_dwCookie);
                            // count is the size before RemoveAt, so the connection is released
                            // only when the list is now empty.
                            if (count <= 1)
                            {
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                m_ConnectionPoint = null;
                                m_aEventSinkHelpers = null;
                            }
                            break;
                        }
                    }
                }
            }

        }


        /// <summary>
        /// Works like add_StarDoc for AbortEx, kept apart from Abort by its own delegate field.
        /// </summary>
        public void add_AbortEx(_DBiPrnDrvEvents_AbortExEventHandler handler)
        {
            lock (this)
            {
                if (m_ConnectionPoint == null)
                {
                    Init();
                }
                _DBiPrnDrvEvents_SinkHelper _DBiPrnDrvEvents_SinkHelper = new _DBiPrnDrvEvents_SinkHelper();
                int cookie = 0;
                m_ConnectionPoint.Advise(_DBiPrnDrvEvents_SinkHelper, out cookie);
                _DBiPrnDrvEvents_SinkHelper.m_dwCookie = cookie;
                // remove_AbortEx matches on this field only.
                _DBiPrnDrvEvents_SinkHelper.m_AbortExDelegate = handler;
                m_aEventSinkHelpers.Add(_DBiPrnDrvEvents_SinkHelper);
            }
        }

        /// <summary>
        /// Works like remove_StarDoc, matching on m_AbortExDelegate.
        /// </summary>
        public void remove_AbortEx(_DBiPrnDrvEvents_AbortExEventHandler handler)
        {
            lock (this)
            {
                if (m_aEventSinkHelpers != null)
                {
                    int count = m_aEventSinkHelpers.Count;
                    for (int index = 0; index < count; index++)
                    {
                        _DBiPrnDrvEvents_SinkHelper _DBiPrnDrvEvents_SinkHelper = (_DBiPrnDrvEvents_SinkHelper)m_aEventSinkHelpers[index];
                        if (_DBiPrnDrvEvents_SinkHelper.m_AbortExDelegate != null && _DBiPrnDrvEvents_SinkHelper.m_AbortExDelegate.Equals(handler))
                        {
                            m_aEventSinkHelpers.RemoveAt(index);
                            m_ConnectionPoint.Unadvise(_DBiPrnDrvEvents_SinkHelper.m_dwCookie);
                            // The same last-subscriber test as every other remove_ method, over
                            // the shared list.
                            if (count <= 1)
                            {
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                m_ConnectionPoint = null;
                                m_aEventSinkHelpers = null;
                            }
                            break;
                        }
                    }
                }
            }

        }


        /// <summary>
        /// Works like add_StarDoc for StartPageEx.
        /// </summary>
        public void add_StartPageEx(_DBiPrnDrvEvents_StartPageExEventHandler handler)
        {
            lock (this)
            {
                if (m_ConnectionPoint == null)
                {
                    Init();
                }
                _DBiPrnDrvEvents_SinkHelper _DBiPrnDrvEvents_SinkHelper = new _DBiPrnDrvEvents_SinkHelper();
                int cookie = 0;
                m_ConnectionPoint.Advise(_DBiPrnDrvEvents_SinkHelper, out cookie);
                _DBiPrnDrvEvents_SinkHelper.m_dwCookie = cookie;
                // remove_StartPageEx matches on this field only.
                _DBiPrnDrvEvents_SinkHelper.m_StartPageExDelegate = handler;
                m_aEventSinkHelpers.Add(_DBiPrnDrvEvents_SinkHelper);
            }
        }

        /// <summary>
        /// Works like remove_StarDoc, matching on m_StartPageExDelegate.
        /// </summary>
        public void remove_StartPageEx(_DBiPrnDrvEvents_StartPageExEventHandler handler)
        {
            lock (this)
            {
                if (m_aEventSinkHelpers != null)
                {
                    int count = m_aEventSinkHelpers.Count;
                    for (int index = 0; index < count; index++)
                    {
                        _DBiPrnDrvEvents_SinkHelper _DBiPrnDrvEvents_SinkHelper = (_DBiPrnDrvEvents_SinkHelper)m_aEventSinkHelpers[index];
                        if (_DBiPrnDrvEvents_SinkHelper.m_StartPageExDelegate != null && _DBiPrnDrvEvents_SinkHelper.m_StartPageExDelegate.Equals(handler))
                        {
                            m_aEventSinkHelpers.RemoveAt(index);
                            m_ConnectionPoint.Unadvise(_DBiPrnDrvEvents_SinkHelper.m_dwCookie);
                            // The connection is released only when no helper of any kind remains.
                            if (count <= 1)
                            {
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                m_ConnectionPoint = null;
                                m_aEventSinkHelpers = null;
                            }
                            break;
                        }
                    }
                }
            }

        }


        /// <summary>
        /// Works like add_StarDoc for MemoryImageEx.
        /// </summary>
        public void add_MemoryImageEx(_DBiPrnDrvEvents_MemoryImageExEventHandler handler)
        {
            lock (this)
            {
                if (m_ConnectionPoint == null)
                {
                    Init();
                }
                _DBiPrnDrvEvents_SinkHelper _DBiPrnDrvEvents_SinkHelper = new _DBiPrnDrvEvents_SinkHelper();
                int cookie = 0;
                m_ConnectionPoint.Advise(_DBiPrnDrvEvents_SinkHelper, out cookie);
                _DBiPrnDrvEvents_SinkHelper.m_dwCookie = cookie;
                // remove_MemoryImageEx matches on this field only.
                _DBiPrnDrvEvents_SinkHelper.m_MemoryImageExDelegate = handler;
                m_aEventSinkHelpers.Add(_DBiPrnDrvEvents_SinkHelper);
            }
        }

        /// <summary>
        /// Works like remove_StarDoc, matching on m_MemoryImageExDelegate.
        /// </summary>
        public void remove_MemoryImageEx(_DBiPrnDrvEvents_MemoryImageExEventHandler handler)
        {
            lock (this)
            {
                if (m_aEventSinkHelpers != null)
                {
                    int count = m_aEventSinkHelpers.Count;
                    for (int index = 0; index < count; index++)
                    {
                        _DBiPrnDrvEvents_SinkHelper _DBiPrnDrvEvents_SinkHelper = (_DBiPrnDrvEvents_SinkHelper)m_aEventSinkHelpers[index];
                        if (_DBiPrnDrvEvents_SinkHelper.m_MemoryImageExDelegate != null && _DBiPrnDrvEvents_SinkHelper.m_MemoryImageExDelegate.Equals(handler))
                        {
                            m_aEventSinkHelpers.RemoveAt(index);
                            m_ConnectionPoint.Unadvise(_DBiPrnDrvEvents_SinkHelper.m_dwCookie);
                            // When this removal empties the list, the connection is released and
                            // Init runs again on the next add.
                            if (count <= 1)
                            {
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                m_ConnectionPoint = null;
                                m_aEventSinkHelpers = null;
                            }
                            break;
                        }
                    }
                }
            }

        }


        /// <summary>
        /// Works like add_StarDoc for ChangeDevmodeEx.
        /// </summary>
        public void add_ChangeDevmodeEx(_DBiPrnDrvEvents_ChangeDevmodeExEventHandler handler)
        {
            lock (this)
            {
                if (m_ConnectionPoint == null)
                {
                    Init();
                }
                _DBiPrnDrvEvents_SinkHelper _DBiPrnDrvEvents_SinkHelper = new _DBiPrnDrvEvents_SinkHelper();
                int cookie = 0;
                m_ConnectionPoint.Advise(_DBiPrnDrvEvents_SinkHelper, out cookie);
                _DBiPrnDrvEvents_SinkHelper.m_dwCookie = cookie;
                // remove_ChangeDevmodeEx matches on this field only.
                _DBiPrnDrvEvents_SinkHelper.m_ChangeDevmodeExDelegate = handler;
                m_aEventSinkHelpers.Add(_DBiPrnDrvEvents_SinkHelper);
            }
        }

        /// <summary>
        /// Works like remove_StarDoc, matching on m_ChangeDevmodeExDelegate.
        /// </summary>
        public void remove_ChangeDevmodeEx(_DBiPrnDrvEvents_ChangeDevmodeExEventHandler handler)
        {
            lock (this)
            {
                if (m_aEventSinkHelpers != null)
                {
                    int count = m_aEventSinkHelpers.Count;
                    for (int index = 0; index < count; index++)
                    {
                        _DBiPrnDrvEvents_SinkHelper _DBiPrnDrvEvents_SinkHelper = (_DBiPrnDrvEvents_SinkHelper)m_aEventSinkHelpers[index];
                        if (_DBiPrnDrvEvents_SinkHelper.m_ChangeDevmodeExDelegate != null && _DBiPrnDrvEvents_SinkHelper.m_ChangeDevmodeExDelegate.Equals(handler))
                        {
                            m_aEventSinkHelpers.RemoveAt(index);
                            m_ConnectionPoint.Unadvise(_DBiPrnDrvEvents_SinkHelper.m_dwCookie);
                            // The connection is released only when the list is empty after this
                            // removal.
                            if (count <= 1)
                            {
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                m_ConnectionPoint = null;
                                m_aEventSinkHelpers = null;
                            }
                            break;
                        }
                    }
                }
            }

        }


        /// <summary>
        /// Works like add_StarDoc for OCRData.
        /// </summary>
        public void add_OCRData(_DBiPrnDrvEvents_OCRDataEventHandler handler)
        {
            lock (this)
            {
                if (m_ConnectionPoint == null)
                {
                    Init();
                }
                _DBiPrnDrvEvents_SinkHelper _DBiPrnDrvEvents_SinkHelper = new _DBiPrnDrvEvents_SinkHelper();
                int cookie = 0;
                m_ConnectionPoint.Advise(_DBiPrnDrvEvents_SinkHelper, out cookie);
                _DBiPrnDrvEvents_SinkHelper.m_dwCookie = cookie;
                // remove_OCRData matches on this field only.
                _DBiPrnDrvEvents_SinkHelper.m_OCRDataDelegate = handler;
                m_aEventSinkHelpers.Add(_DBiPrnDrvEvents_SinkHelper);
            }
        }

        /// <summary>
        /// Works like remove_StarDoc, matching on m_OCRDataDelegate and unadvising by that helper's
        /// cookie.
        /// </summary>
        public void remove_OCRData(_DBiPrnDrvEvents_OCRDataEventHandler handler)
        {
            lock (this)
            {
                if (m_aEventSinkHelpers != null)
                {
                    int count = m_aEventSinkHelpers.Count;
                    for (int index = 0; index < count; index++)
                    {
                        _DBiPrnDrvEvents_SinkHelper _DBiPrnDrvEvents_SinkHelper = (_DBiPrnDrvEvents_SinkHelper)m_aEventSinkHelpers[index];
                        if (_DBiPrnDrvEvents_SinkHelper.m_OCRDataDelegate != null && _DBiPrnDrvEvents_SinkHelper.m_OCRDataDelegate.Equals(handler))
                        {
                            m_aEventSinkHelpers.RemoveAt(index);
                            m_ConnectionPoint.Unadvise(_DBiPrnDrvEvents_SinkHelper.m_dwCookie);
                            // A value of 1 means the removed OCRData helper was the only
                            // subscription left.
                            if (count <= 1)
                            {
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                m_ConnectionPoint = null;
                                m_aEventSinkHelpers = null;
                            }
                            break;
                        }
                    }
                }
            }

        }


        /// <summary>
        /// Works like add_StarDoc for TextData, the last event kind handled here; it shares the
        /// same connection point and list as the others.
        /// </summary>
        public void add_TextData(_DBiPrnDrvEvents_TextDataEventHandler handler)
        {
            lock (this)
            {
                if (m_ConnectionPoint == null)
                {
                    Init();
                }
                _DBiPrnDrvEvents_SinkHelper _DBiPrnDrvEvents_SinkHelper = new _DBiPrnDrvEvents_SinkHelper();
                int cookie = 0;
                m_ConnectionPoint.Advise(_DBiPrnDrvEvents_SinkHelper, out cookie);
                _DBiPrnDrvEvents_SinkHelper.m_dwCookie = cookie;
                // remove_TextData matches on this field only.
                _DBiPrnDrvEvents_SinkHelper.m_TextDataDelegate = handler;
                m_aEventSinkHelpers.Add(_DBiPrnDrvEvents_SinkHelper);
            }
        }

        /// <summary>
        /// Works like remove_StarDoc, matching on m_TextDataDelegate; an unknown handler or an
        /// empty list leaves everything as it is.
        /// </summary>
        public void remove_TextData(_DBiPrnDrvEvents_TextDataEventHandler handler)
        {
            lock (this)
            {
                if (m_aEventSinkHelpers != null)
                {
                    int count = m_aEventSinkHelpers.Count;
                    for (int index = 0; index < count; index++)
                    {
                        _DBiPrnDrvEvents_SinkHelper _DBiPrnDrvEvents_SinkHelper = (_DBiPrnDrvEvents_SinkHelper)m_aEventSinkHelpers[index];
                        if (_DBiPrnDrvEvents_SinkHelper.m_TextDataDelegate != null && _DBiPrnDrvEvents_SinkHelper.m_TextDataDelegate.Equals(handler))
                        {
                            m_aEventSinkHelpers.RemoveAt(index);
                            m_ConnectionPoint.Unadvise(_DBiPrnDrvEvents_SinkHelper.m_dwCookie);
                            // Releases the connection only when the list is empty after this
                            // removal.
                            if (count <= 1)
                            {
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                m_ConnectionPoint = null;
                                m_aEventSinkHelpers = null;
                            }
                            break;
                        }
                    }
                }
            }

        }

        /// <summary>
        /// Only stores the container, so no COM call happens until the first add_. The object must
        /// implement IConnectionPointContainer, or the cast throws InvalidCastException.
        /// </summary>
        public _DBiPrnDrvEvents_EventProvider(object obj)
        {
            m_ConnectionPointContainer = (System.Runtime.InteropServices.ComTypes.IConnectionPointContainer)obj;
        }
        /// <summary>
        /// Runs Finalize, then tells the runtime not to call the finalizer again for this instance,
        /// so the cleanup is not repeated during garbage collection.
        /// </summary>
        public void Dispose()
        {
            Finalize();
            GC.SuppressFinalize(this);
        }
    }
}
