namespace JDCompPort {
    using System.Runtime.InteropServices.ComTypes;
    using System;
    using System.Collections;
    internal sealed partial class IJDComponentEvents_EventProvider : IJDComponentEvents_Event, System.IDisposable {
        private System.Runtime.InteropServices.ComTypes.IConnectionPointContainer
            m_ConnectionPointContainer;
        private System.Collections.ArrayList m_aEventSinkHelpers;
        private System.Runtime.InteropServices.ComTypes.IConnectionPoint m_ConnectionPoint;
        /// <summary>
        /// Looks up the connection point for the event interface identified by this IID. The
        /// connection point and the sink list are created together, so both are either null or set.
        /// </summary>
        private void Init() {
            System.Runtime.InteropServices.ComTypes.IConnectionPoint pCP;
            System.Guid g_IID_IJDComponentEvents = typeof(IJDComponentEvents).GUID;
            m_ConnectionPointContainer.FindConnectionPoint(ref g_IID_IJDComponentEvents, out pCP
                );
            m_ConnectionPoint = pCP;
            m_aEventSinkHelpers = new System.Collections.ArrayList();
        }
        public void add_OnRead(IJDComponentEvents_OnReadEventHandler pDelegate) {
            // Locks on this instance, so every add and remove is serialized. Each pairs with Exit
            // in the finally block, so the lock is released even when Init or Advise throws.
            System.Threading.Monitor.Enter(this);
            try {
                // Connects lazily on the first subscription, or again after the last subscriber
                // has left.
                if (m_ConnectionPoint == null) {
                    Init();
                }
                // Each subscriber gets its own sink and its own Advise call, even for the same
                // event kind. The component therefore calls one sink per handler.
                IJDComponentEvents_SinkHelper pSinkHelper = new IJDComponentEvents_SinkHelper();
                int pdwCookie = 0;
                // Advise runs before the sink is added to the list. If it throws, the list stays
                // unchanged and no cookie is recorded.
                m_ConnectionPoint.Advise(pSinkHelper, out pdwCookie);
                // The cookie identifies this sink's advise connection, and Unadvise needs it to
                // detach this sink alone.
                pSinkHelper.m_dwCookie = pdwCookie;
                pSinkHelper.m_OnReadDelegate = pDelegate;
                m_aEventSinkHelpers.Add(pSinkHelper);
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        public void remove_OnRead(IJDComponentEvents_OnReadEventHandler pDelegate) {
            System.Threading.Monitor.Enter(this);
            try {
                // Null when nothing has been subscribed yet, or after the last sink was removed.
                // In that case removing does nothing.
                if (m_aEventSinkHelpers != null) {
                    int cnt = m_aEventSinkHelpers.Count;
                    for (int i = 0;i < cnt;i++) {
                        IJDComponentEvents_SinkHelper pSinkHelper = (IJDComponentEvents_SinkHelper)
                                m_aEventSinkHelpers[i];
                        // Delegate Equals compares target and method, so a new delegate instance
                        // for the same handler still matches. Sinks that hold a different event
                        // kind have this field null and are skipped.
                        if (pSinkHelper.m_OnReadDelegate != null && pSinkHelper.m_OnReadDelegate.Equals
                                (pDelegate)) {
                            m_aEventSinkHelpers.RemoveAt(i);
                            m_ConnectionPoint.Unadvise(pSinkHelper.m_dwCookie);
                            // cnt was taken before RemoveAt, so 1 means this was the last sink of
                            // any event kind. The connection point is then released and both
                            // fields are nulled, so the next add calls Init again. For example,
                            // with OnRead and OnClose subscribed, removing OnRead leaves the
                            // connection open.
                            if (cnt == 1) {
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                m_ConnectionPoint = null;
                                m_aEventSinkHelpers = null;
                            }
                            // Stops after the first match, which also keeps the loop index valid
                            // after RemoveAt. A delegate added twice holds two sinks and needs two
                            // removes. A delegate that isn't found leaves everything unchanged.
                            break;
                        }
                    }
                }
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        public void add_OnOpen(IJDComponentEvents_OnOpenEventHandler pDelegate) {
            System.Threading.Monitor.Enter(this);
            try {
                if (m_ConnectionPoint == null) {
                    Init();
                }
                IJDComponentEvents_SinkHelper pSinkHelper = new IJDComponentEvents_SinkHelper();
                int pdwCookie = 0;
                m_ConnectionPoint.Advise(pSinkHelper, out pdwCookie);
                pSinkHelper.m_dwCookie = pdwCookie;
                pSinkHelper.m_OnOpenDelegate = pDelegate;
                m_aEventSinkHelpers.Add(pSinkHelper);
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        public void remove_OnOpen(IJDComponentEvents_OnOpenEventHandler pDelegate) {
            System.Threading.Monitor.Enter(this);
            try {
                if (m_aEventSinkHelpers != null) {
                    int cnt = m_aEventSinkHelpers.Count;
                    for (int i = 0;i < cnt;i++) {
                        IJDComponentEvents_SinkHelper pSinkHelper = (IJDComponentEvents_SinkHelper)
                                m_aEventSinkHelpers[i];
                        if (pSinkHelper.m_OnOpenDelegate != null && pSinkHelper.m_OnOpenDelegate.Equals
                                (pDelegate)) {
                            // Uses the same removal rules as remove_OnRead.
                            m_aEventSinkHelpers.RemoveAt(i);
                            m_ConnectionPoint.Unadvise(pSinkHelper.m_dwCookie);
                            if (cnt == 1) {
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                m_ConnectionPoint = null;
                                m_aEventSinkHelpers = null;
                            }
                            break;
                        }
                    }
                }
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        public void add_OnClose(IJDComponentEvents_OnCloseEventHandler pDelegate) {
            System.Threading.Monitor.Enter(this);
            try {
                if (m_ConnectionPoint == null) {
                    Init();
                }
                IJDComponentEvents_SinkHelper pSinkHelper = new IJDComponentEvents_SinkHelper();
                int pdwCookie = 0;
                m_ConnectionPoint.Advise(pSinkHelper, out pdwCookie);
                pSinkHelper.m_dwCookie = pdwCookie;
                pSinkHelper.m_OnCloseDelegate = pDelegate;
                m_aEventSinkHelpers.Add(pSinkHelper);
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        public void remove_OnClose(IJDComponentEvents_OnCloseEventHandler pDelegate) {
            System.Threading.Monitor.Enter(this);
            try {
                if (m_aEventSinkHelpers != null) {
                    int cnt = m_aEventSinkHelpers.Count;
                    for (int i = 0;i < cnt;i++) {
                        IJDComponentEvents_SinkHelper pSinkHelper = (IJDComponentEvents_SinkHelper)
                                m_aEventSinkHelpers[i];
                        if (pSinkHelper.m_OnCloseDelegate != null && pSinkHelper.m_OnCloseDelegate.Equals
                                (pDelegate)) {
                            // Uses the same removal rules as remove_OnRead.
                            m_aEventSinkHelpers.RemoveAt(i);
                            m_ConnectionPoint.Unadvise(pSinkHelper.m_dwCookie);
                            if (cnt == 1) {
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                m_ConnectionPoint = null;
                                m_aEventSinkHelpers = null;
                            }
                            break;
                        }
                    }
                }
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        public void add_OnWaveIn(IJDComponentEvents_OnWaveInEventHandler pDelegate) {
            System.Threading.Monitor.Enter(this);
            try {
                if (m_ConnectionPoint == null) {
                    Init();
                }
                IJDComponentEvents_SinkHelper pSinkHelper = new IJDComponentEvents_SinkHelper();
                int pdwCookie = 0;
                m_ConnectionPoint.Advise(pSinkHelper, out pdwCookie);
                pSinkHelper.m_dwCookie = pdwCookie;
                pSinkHelper.m_OnWaveInDelegate = pDelegate;
                m_aEventSinkHelpers.Add(pSinkHelper);
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        public void remove_OnWaveIn(IJDComponentEvents_OnWaveInEventHandler pDelegate) {
            System.Threading.Monitor.Enter(this);
            try {
                if (m_aEventSinkHelpers != null) {
                    int cnt = m_aEventSinkHelpers.Count;
                    for (int i = 0;i < cnt;i++) {
                        IJDComponentEvents_SinkHelper pSinkHelper = (IJDComponentEvents_SinkHelper)
                                m_aEventSinkHelpers[i];
                        if (pSinkHelper.m_OnWaveInDelegate != null && pSinkHelper.m_OnWaveInDelegate.Equals
                                (pDelegate)) {
                            // Uses the same removal rules as remove_OnRead.
                            m_aEventSinkHelpers.RemoveAt(i);
                            m_ConnectionPoint.Unadvise(pSinkHelper.m_dwCookie);
                            if (cnt == 1) {
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                m_ConnectionPoint = null;
                                m_aEventSinkHelpers = null;
                            }
                            break;
                        }
                    }
                }
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        public void add_OnKeyPress(IJDComponentEvents_OnKeyPressEventHandler pDelegate) {
            System.Threading.Monitor.Enter(this);
            try {
                if (m_ConnectionPoint == null) {
                    Init();
                }
                IJDComponentEvents_SinkHelper pSinkHelper = new IJDComponentEvents_SinkHelper();
                int pdwCookie = 0;
                m_ConnectionPoint.Advise(pSinkHelper, out pdwCookie);
                pSinkHelper.m_dwCookie = pdwCookie;
                pSinkHelper.m_OnKeyPressDelegate = pDelegate;
                m_aEventSinkHelpers.Add(pSinkHelper);
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        public void remove_OnKeyPress(IJDComponentEvents_OnKeyPressEventHandler pDelegate) {
            System.Threading.Monitor.Enter(this);
            try {
                if (m_aEventSinkHelpers != null) {
                    int cnt = m_aEventSinkHelpers.Count;
                    for (int i = 0;i < cnt;i++) {
                        IJDComponentEvents_SinkHelper pSinkHelper = (IJDComponentEvents_SinkHelper)
                                m_aEventSinkHelpers[i];
                        if (pSinkHelper.m_OnKeyPressDelegate != null && pSinkHelper.m_OnKeyPressDelegate.Equals
                                (pDelegate)) {
                            // Uses the same removal rules as remove_OnRead.
                            m_aEventSinkHelpers.RemoveAt(i);
                            m_ConnectionPoint.Unadvise(pSinkHelper.m_dwCookie);
                            if (cnt == 1) {
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                m_ConnectionPoint = null;
                                m_aEventSinkHelpers = null;
                            }
                            break;
                        }
                    }
                }
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        /// <summary>
        /// The cast runs at construction, so an object that is not a connection point container
        /// fails here rather than at the first subscription.
        /// </summary>
        public IJDComponentEvents_EventProvider(object container) {
            this.m_ConnectionPointContainer = (System.Runtime.InteropServices.ComTypes.IConnectionPointContainer)
                    container;
        }
        /// <summary>
        /// Runs the finalizer inherited from object through reflection, then stops the runtime from
        /// finalizing this instance a second time.
        /// </summary>
        public void Dispose() {
            typeof(object).GetMethod("Finalize", System.Reflection.BindingFlags.NonPublic
                    | System.Reflection.BindingFlags.Instance).Invoke(this, null);
            System.GC.SuppressFinalize(this);
        }
    }
}
