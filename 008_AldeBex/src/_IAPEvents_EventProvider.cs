/*
 * Bridges COM connection-point events from a wrapped object to .NET delegates, one subscription
 * per handler. The constructor keeps the object's IConnectionPointContainer. The first add_ call
 * runs Init, which looks up one connection point on that container by interface ID and creates the
 * shared helper list. Each add_ call Advises a fresh _IAPEvents_SinkHelper, records its cookie and
 * the handler, and appends it. Each remove_ call Unadvises the first helper whose matching
 * delegate field equals the handler, and releases the connection point once the list held only
 * that helper, so a later add_ starts from Init again. All add_ and remove_ bodies hold a Monitor
 * lock on this instance.
 */
namespace AldeBex {
    using System;
    using System.Runtime.InteropServices;
    using System.Collections;
    
    
    internal sealed partial class _IAPEvents_EventProvider : _IAPEvents_Event, IDisposable {
        
        /// <summary>
        /// Set once by the constructor and only read afterwards, in Init; every later Init
        /// re-queries this same container.
        /// </summary>
        private System.Runtime.InteropServices.ComTypes.IConnectionPointContainer m_ConnectionPointContainer;
        
        /// <summary>
        /// Holds one _IAPEvents_SinkHelper per successful add_ call, in the order they were added.
        /// It is null until the first Init and null again after the last helper is removed, which
        /// is how remove_ calls recognise that nothing is subscribed.
        /// </summary>
        private System.Collections.ArrayList m_aEventSinkHelpers;
        
        /// <summary>
        /// Null means no live subscription. add_ calls test this field to decide whether Init must
        /// run, and remove_ calls set it back to null after releasing it.
        /// </summary>
        private System.Runtime.InteropServices.ComTypes.IConnectionPoint m_ConnectionPoint;
        
        /// <summary>
        /// Called only from add_ methods while the instance lock is held, so two threads cannot
        /// both find the field null and build two connection points. It replaces the helper list
        /// with an empty one, which is harmless because it only runs when no connection point is
        /// held.
        /// </summary>
        private void Init() {
            // Local out target so the field is only assigned once FindConnectionPoint has returned
            // without throwing.
            System.Runtime.InteropServices.ComTypes.IConnectionPoint pCPLocal = null;
            // These 16 bytes are the interface ID passed to FindConnectionPoint; a different ID
            // selects a different connection point on the container, or none.
            Guid IID__IAPEvents = new System.Guid(new byte[] {
                        32,
                        5,
                        198,
                        142,
                        164,
                        182,
                        165,
                        72,
                        153,
                        217,
                        253,
                        193,
                        42,
                        164,
                        109,
                        149});
            // A failing HRESULT here comes back as an exception; the field and the list then stay
            // null, and the next add_ call tries Init again.
            this.m_ConnectionPointContainer.FindConnectionPoint(ref IID__IAPEvents, out pCPLocal);
            // From here on m_ConnectionPoint is non-null, which every remove_ call relies on when
            // it calls Unadvise.
            this.m_ConnectionPoint = pCPLocal;
            // Created after the lookup succeeds, so the list exists exactly when a connection
            // point is held.
            this.m_aEventSinkHelpers = new System.Collections.ArrayList();
        }
        
        /// <summary>
        /// Subscribes a handler by giving it its own sink helper and its own Advise call. Adding
        /// the same handler twice yields two helpers with two cookies, and each needs its own
        /// remove call.
        /// </summary>
        public void add_EnumerateShowsCallback(_IAPEvents_EnumerateShowsCallbackEventHandler value) {
            // Entered before the try so that Exit in the finally block only runs once the lock is
            // actually held.
            System.Threading.Monitor.Enter(this);
            try {
                // Lazy setup: true on the first subscription and again after the last one has been
                // removed.
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                AldeBex._IAPEvents_SinkHelper pSinkHelper = new AldeBex._IAPEvents_SinkHelper();
                int cookie = 0;
                // Advise registers the helper with the connection point and hands back the cookie;
                // if it throws, the helper is never added to the list and nothing needs undoing.
                this.m_ConnectionPoint.Advise(pSinkHelper, out cookie);
                // The cookie is the only value Unadvise accepts later, so it is stored on the
                // helper that the remove path finds.
                pSinkHelper.m_dwCookie = cookie;
                pSinkHelper.m_EnumerateShowsCallbackDelegate = value;
                // Appending only after Advise succeeded keeps every helper in the list matched by
                // a live advise.
                this.m_aEventSinkHelpers.Add(pSinkHelper);
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Scans for the first helper whose EnumerateShowsCallback delegate equals value, using
        /// Delegate.Equals, which compares target and method. An unmatched value, or a call made
        /// before any add_, changes nothing.
        /// </summary>
        public void remove_EnumerateShowsCallback(_IAPEvents_EnumerateShowsCallbackEventHandler value) {
            System.Threading.Monitor.Enter(this);
            try {
                // Null either before the first add_ or after the last helper was removed; in both
                // cases there is nothing to unadvise.
                if ((this.m_aEventSinkHelpers != null)) {
                    // count is read before the removal, so it is the list size including the
                    // helper about to be removed.
                    int count = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; (i < count); i = (i + 1)) {
                        AldeBex._IAPEvents_SinkHelper sinkHelper = ((AldeBex._IAPEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                        // Helpers created for other events have this field null, so the null check
                        // limits the match to EnumerateShowsCallback subscriptions.
                        if (((sinkHelper.m_EnumerateShowsCallbackDelegate != null) 
                                    && sinkHelper.m_EnumerateShowsCallbackDelegate.Equals(value))) {
                            // Removing during the loop is fine here because every path through
                            // this branch ends in a break.
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                            // Example: with three helpers count is 3, so after unadvising one the
                            // connection point stays for the other two. With count 1 the list is
                            // now empty and the teardown below runs.
                            if ((count > 1)) {
                                break;
                            }
                            // Releases the runtime wrapper's reference to the connection point
                            // once no helper is subscribed any longer.
                            Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            // Nulling both fields returns the provider to its initial state, so
                            // the next add_ call runs Init again.
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                            break;
                        }
                    }
                }
            }
            finally {
                // Released on every path, including a throw from Unadvise or ReleaseComObject.
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Same subscription sequence as the other add_ methods, but the handler goes into
        /// m_EnumerateHostsCallbackDelegate. All events share one connection point and one list, so
        /// this call may reuse a point created by any other add_.
        /// </summary>
        public void add_EnumerateHostsCallback(_IAPEvents_EnumerateHostsCallbackEventHandler value) {
            System.Threading.Monitor.Enter(this);
            try {
                // If another event's handler has already been added, Init is skipped and this call
                // Advises on the existing connection point.
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                AldeBex._IAPEvents_SinkHelper pSinkHelper = new AldeBex._IAPEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(pSinkHelper, out cookie);
                pSinkHelper.m_dwCookie = cookie;
                // Only this one delegate field is set, so the helper is matched later by
                // remove_EnumerateHostsCallback and by no other remove_ method.
                pSinkHelper.m_EnumerateHostsCallbackDelegate = value;
                this.m_aEventSinkHelpers.Add(pSinkHelper);
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Removes the first EnumerateHostsCallback helper equal to value; the teardown test uses
        /// the total list size, so helpers of other events keep the connection point alive.
        /// </summary>
        public void remove_EnumerateHostsCallback(_IAPEvents_EnumerateHostsCallbackEventHandler value) {
            System.Threading.Monitor.Enter(this);
            try {
                if ((this.m_aEventSinkHelpers != null)) {
                    // Counts helpers for all events, not just this one.
                    int count = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; (i < count); i = (i + 1)) {
                        AldeBex._IAPEvents_SinkHelper sinkHelper = ((AldeBex._IAPEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                        // A null value never matches, because the null check is evaluated first.
                        if (((sinkHelper.m_EnumerateHostsCallbackDelegate != null) 
                                    && sinkHelper.m_EnumerateHostsCallbackDelegate.Equals(value))) {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                            // Keeps the shared connection point while any helper, for this or
                            // another event, is still in the list.
                            if ((count > 1)) {
                                break;
                            }
                            // Only reached when the list had exactly one entry, the helper just
                            // removed.
                            Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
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
        /// Adds a handler for EnumerateDirectorsCallback through a new sink helper and its own
        /// advise cookie.
        /// </summary>
        public void add_EnumerateDirectorsCallback(_IAPEvents_EnumerateDirectorsCallbackEventHandler value) {
            System.Threading.Monitor.Enter(this);
            try {
                // Checked under the lock, so concurrent add_ calls never run Init twice.
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                AldeBex._IAPEvents_SinkHelper pSinkHelper = new AldeBex._IAPEvents_SinkHelper();
                int cookie = 0;
                // The cookie comes from the connection point; its value is not interpreted here,
                // only stored.
                this.m_ConnectionPoint.Advise(pSinkHelper, out cookie);
                pSinkHelper.m_dwCookie = cookie;
                // The delegate is stored after Advise returns, so the helper is fully set up only
                // once both fields are written.
                pSinkHelper.m_EnumerateDirectorsCallbackDelegate = value;
                this.m_aEventSinkHelpers.Add(pSinkHelper);
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Looks up the EnumerateDirectorsCallback helper by delegate equality and unadvises it,
        /// tearing down the connection point when it was the last helper.
        /// </summary>
        public void remove_EnumerateDirectorsCallback(_IAPEvents_EnumerateDirectorsCallbackEventHandler value) {
            System.Threading.Monitor.Enter(this);
            try {
                if ((this.m_aEventSinkHelpers != null)) {
                    int count = this.m_aEventSinkHelpers.Count;
                    // Scans from index 0, so when the same handler was added twice the earlier
                    // helper is removed first.
                    for (int i = 0; (i < count); i = (i + 1)) {
                        AldeBex._IAPEvents_SinkHelper sinkHelper = ((AldeBex._IAPEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                        if (((sinkHelper.m_EnumerateDirectorsCallbackDelegate != null) 
                                    && sinkHelper.m_EnumerateDirectorsCallbackDelegate.Equals(value))) {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            // Unadvise uses the cookie stored by the matching add_ call; the
                            // helper has already left the list by this point.
                            this.m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                            if ((count > 1)) {
                                break;
                            }
                            // After release the field is set to null before anything else can use
                            // it under this lock.
                            Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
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
        /// Subscribes a SendShowInfo handler; the pattern matches every other add_ method and
        /// differs only in which delegate field is filled.
        /// </summary>
        public void add_SendShowInfo(_IAPEvents_SendShowInfoEventHandler value) {
            System.Threading.Monitor.Enter(this);
            try {
                // A null connection point means either first use or a full teardown by an earlier
                // remove_ call.
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                AldeBex._IAPEvents_SinkHelper pSinkHelper = new AldeBex._IAPEvents_SinkHelper();
                int cookie = 0;
                // If Advise throws, the exception leaves the method after the finally releases the
                // lock, and the list is unchanged.
                this.m_ConnectionPoint.Advise(pSinkHelper, out cookie);
                pSinkHelper.m_dwCookie = cookie;
                pSinkHelper.m_SendShowInfoDelegate = value;
                // From here the helper is reachable by remove_SendShowInfo through the shared
                // list.
                this.m_aEventSinkHelpers.Add(pSinkHelper);
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Drops one SendShowInfo subscription: the first helper whose delegate equals value is
        /// removed from the list and unadvised.
        /// </summary>
        public void remove_SendShowInfo(_IAPEvents_SendShowInfoEventHandler value) {
            System.Threading.Monitor.Enter(this);
            try {
                if ((this.m_aEventSinkHelpers != null)) {
                    // Captured once; the loop never runs past a removal, so the stale bound is
                    // never used after RemoveAt.
                    int count = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; (i < count); i = (i + 1)) {
                        AldeBex._IAPEvents_SinkHelper sinkHelper = ((AldeBex._IAPEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                        // Matches only helpers made by add_SendShowInfo, because only that method
                        // fills this field.
                        if (((sinkHelper.m_SendShowInfoDelegate != null) 
                                    && sinkHelper.m_SendShowInfoDelegate.Equals(value))) {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                            // More than one helper before removal means at least one remains, so
                            // teardown is skipped.
                            if ((count > 1)) {
                                break;
                            }
                            Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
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
        /// Registers a SendMode handler with its own helper; two different handlers produce two
        /// helpers and two advise cookies on the same connection point.
        /// </summary>
        public void add_SendMode(_IAPEvents_SendModeEventHandler value) {
            System.Threading.Monitor.Enter(this);
            try {
                // Lazy Init keeps the container untouched until a handler is actually added.
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                AldeBex._IAPEvents_SinkHelper pSinkHelper = new AldeBex._IAPEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(pSinkHelper, out cookie);
                pSinkHelper.m_dwCookie = cookie;
                // Sets the single delegate field that remove_SendMode will compare against.
                pSinkHelper.m_SendModeDelegate = value;
                this.m_aEventSinkHelpers.Add(pSinkHelper);
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Finds the first SendMode helper equal to value and unadvises it; with no match the list
        /// and the connection point stay as they were.
        /// </summary>
        public void remove_SendMode(_IAPEvents_SendModeEventHandler value) {
            System.Threading.Monitor.Enter(this);
            try {
                // Guards the case where this is called before any add_ or after a full teardown.
                if ((this.m_aEventSinkHelpers != null)) {
                    int count = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; (i < count); i = (i + 1)) {
                        AldeBex._IAPEvents_SinkHelper sinkHelper = ((AldeBex._IAPEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                        // Delegate.Equals means an equal but separately created delegate for the
                        // same target and method also matches.
                        if (((sinkHelper.m_SendModeDelegate != null) 
                                    && sinkHelper.m_SendModeDelegate.Equals(value))) {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                            // Example: SendMode and SendText handlers both subscribed gives count
                            // 2, so removing the SendMode one keeps the point for the SendText
                            // helper.
                            if ((count > 1)) {
                                break;
                            }
                            Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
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
        /// Adds a SendShowChange handler through a fresh sink helper, under the same lock as every
        /// other add_ and remove_ method.
        /// </summary>
        public void add_SendShowChange(_IAPEvents_SendShowChangeEventHandler value) {
            System.Threading.Monitor.Enter(this);
            try {
                // Re-evaluated on each call because remove_ methods can null the field in between.
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                AldeBex._IAPEvents_SinkHelper pSinkHelper = new AldeBex._IAPEvents_SinkHelper();
                int cookie = 0;
                // Registers the helper as an event sink; the connection point calls it until the
                // matching Unadvise.
                this.m_ConnectionPoint.Advise(pSinkHelper, out cookie);
                pSinkHelper.m_dwCookie = cookie;
                pSinkHelper.m_SendShowChangeDelegate = value;
                // The list keeps the helper reachable for remove_SendShowChange to locate by its
                // delegate.
                this.m_aEventSinkHelpers.Add(pSinkHelper);
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Removes one SendShowChange subscription and, if it was the only helper left, releases
        /// the connection point.
        /// </summary>
        public void remove_SendShowChange(_IAPEvents_SendShowChangeEventHandler value) {
            System.Threading.Monitor.Enter(this);
            try {
                // A null list implies a null connection point, so the Unadvise below is never
                // reached without one.
                if ((this.m_aEventSinkHelpers != null)) {
                    int count = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; (i < count); i = (i + 1)) {
                        AldeBex._IAPEvents_SinkHelper sinkHelper = ((AldeBex._IAPEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                        if (((sinkHelper.m_SendShowChangeDelegate != null) 
                                    && sinkHelper.m_SendShowChangeDelegate.Equals(value))) {
                            // Unadvise follows RemoveAt; if it throws, the helper is already out
                            // of the list and the lock is still released.
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                            // Breaks out without teardown when other helpers still depend on the
                            // connection point.
                            if ((count > 1)) {
                                break;
                            }
                            Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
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
        /// Subscribes a SendRecord handler; each call costs one Advise on the shared connection
        /// point.
        /// </summary>
        public void add_SendRecord(_IAPEvents_SendRecordEventHandler value) {
            System.Threading.Monitor.Enter(this);
            try {
                // Init is entered at most once per lifetime of a connection point because of this
                // null test.
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                AldeBex._IAPEvents_SinkHelper pSinkHelper = new AldeBex._IAPEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(pSinkHelper, out cookie);
                pSinkHelper.m_dwCookie = cookie;
                // Written after the cookie; both fields are set before the lock is released.
                pSinkHelper.m_SendRecordDelegate = value;
                this.m_aEventSinkHelpers.Add(pSinkHelper);
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Finds the first SendRecord helper matching value, unadvises it and, when it was the last
        /// helper, frees the connection point.
        /// </summary>
        public void remove_SendRecord(_IAPEvents_SendRecordEventHandler value) {
            System.Threading.Monitor.Enter(this);
            try {
                if ((this.m_aEventSinkHelpers != null)) {
                    // Includes helpers for every event, so the last-helper test reflects all
                    // subscriptions.
                    int count = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; (i < count); i = (i + 1)) {
                        AldeBex._IAPEvents_SinkHelper sinkHelper = ((AldeBex._IAPEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                        // Non-SendRecord helpers are skipped because this field is null on them.
                        if (((sinkHelper.m_SendRecordDelegate != null) 
                                    && sinkHelper.m_SendRecordDelegate.Equals(value))) {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                            // Example: count 1 means this was the sole subscription, so execution
                            // falls through to the release below.
                            if ((count > 1)) {
                                break;
                            }
                            Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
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
        /// Adds a SendBusyAll handler with its own helper and cookie.
        /// </summary>
        public void add_SendBusyAll(_IAPEvents_SendBusyAllEventHandler value) {
            System.Threading.Monitor.Enter(this);
            try {
                // The first add_ of any event pays for Init; later calls reuse the stored point.
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                AldeBex._IAPEvents_SinkHelper pSinkHelper = new AldeBex._IAPEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(pSinkHelper, out cookie);
                pSinkHelper.m_dwCookie = cookie;
                // This field alone ties the helper to the SendBusyAll event for later removal.
                pSinkHelper.m_SendBusyAllDelegate = value;
                this.m_aEventSinkHelpers.Add(pSinkHelper);
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Unsubscribes the first SendBusyAll helper equal to value; removing a handler that was
        /// never added changes nothing.
        /// </summary>
        public void remove_SendBusyAll(_IAPEvents_SendBusyAllEventHandler value) {
            System.Threading.Monitor.Enter(this);
            try {
                // Skipped when no subscriptions exist, so no COM call is made then.
                if ((this.m_aEventSinkHelpers != null)) {
                    int count = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; (i < count); i = (i + 1)) {
                        AldeBex._IAPEvents_SinkHelper sinkHelper = ((AldeBex._IAPEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                        // The null check also keeps a null value from matching anything.
                        if (((sinkHelper.m_SendBusyAllDelegate != null) 
                                    && sinkHelper.m_SendBusyAllDelegate.Equals(value))) {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                            // Teardown only happens when this removal empties the list.
                            if ((count > 1)) {
                                break;
                            }
                            Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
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
        /// Registers a SendTransfer handler; the helper it creates lives in the shared list until a
        /// matching remove call.
        /// </summary>
        public void add_SendTransfer(_IAPEvents_SendTransferEventHandler value) {
            System.Threading.Monitor.Enter(this);
            try {
                // Ensures a connection point and a list exist before Advise and Add use them.
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                AldeBex._IAPEvents_SinkHelper pSinkHelper = new AldeBex._IAPEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(pSinkHelper, out cookie);
                pSinkHelper.m_dwCookie = cookie;
                // Fills the SendTransfer slot so the helper can be found by delegate equality
                // later.
                pSinkHelper.m_SendTransferDelegate = value;
                this.m_aEventSinkHelpers.Add(pSinkHelper);
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Finds the SendTransfer helper to drop by delegate equality, unadvises it with its own
        /// cookie and tears down when nothing is left.
        /// </summary>
        public void remove_SendTransfer(_IAPEvents_SendTransferEventHandler value) {
            System.Threading.Monitor.Enter(this);
            try {
                // Nothing to do when the list was never created or has been reset.
                if ((this.m_aEventSinkHelpers != null)) {
                    int count = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; (i < count); i = (i + 1)) {
                        AldeBex._IAPEvents_SinkHelper sinkHelper = ((AldeBex._IAPEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                        if (((sinkHelper.m_SendTransferDelegate != null) 
                                    && sinkHelper.m_SendTransferDelegate.Equals(value))) {
                            // The stored cookie identifies exactly this advise to the connection
                            // point.
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                            // With count above 1 other helpers still need the point, so it is
                            // kept.
                            if ((count > 1)) {
                                break;
                            }
                            Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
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
        /// Subscribes a SendMute handler via a new helper advised on the shared connection point.
        /// </summary>
        public void add_SendMute(_IAPEvents_SendMuteEventHandler value) {
            System.Threading.Monitor.Enter(this);
            try {
                // Creates the connection point and list on demand, inside the lock.
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                AldeBex._IAPEvents_SinkHelper pSinkHelper = new AldeBex._IAPEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(pSinkHelper, out cookie);
                pSinkHelper.m_dwCookie = cookie;
                // Only this delegate field is filled, which decides which remove method can match
                // the helper.
                pSinkHelper.m_SendMuteDelegate = value;
                this.m_aEventSinkHelpers.Add(pSinkHelper);
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Removes one SendMute subscription; duplicates of the same handler are removed one per
        /// call, oldest first.
        /// </summary>
        public void remove_SendMute(_IAPEvents_SendMuteEventHandler value) {
            System.Threading.Monitor.Enter(this);
            try {
                // Returns without effect before any subscription or after full teardown.
                if ((this.m_aEventSinkHelpers != null)) {
                    int count = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; (i < count); i = (i + 1)) {
                        AldeBex._IAPEvents_SinkHelper sinkHelper = ((AldeBex._IAPEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                        // Compares only against SendMute delegates; others are null on this
                        // helper.
                        if (((sinkHelper.m_SendMuteDelegate != null) 
                                    && sinkHelper.m_SendMuteDelegate.Equals(value))) {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                            // Stops after one removal when other helpers remain.
                            if ((count > 1)) {
                                break;
                            }
                            Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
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
        /// Adds a SendRingMute handler; like the others, it Advises a separate helper and stores it
        /// with its cookie.
        /// </summary>
        public void add_SendRingMute(_IAPEvents_SendRingMuteEventHandler value) {
            System.Threading.Monitor.Enter(this);
            try {
                // Reuses an existing connection point set up by any earlier add_ call.
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                AldeBex._IAPEvents_SinkHelper pSinkHelper = new AldeBex._IAPEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(pSinkHelper, out cookie);
                pSinkHelper.m_dwCookie = cookie;
                // Delegate stored so remove_SendRingMute can find this helper by equality.
                pSinkHelper.m_SendRingMuteDelegate = value;
                this.m_aEventSinkHelpers.Add(pSinkHelper);
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Drops the first SendRingMute helper equal to value and unadvises it, releasing the
        /// shared point when it was the last.
        /// </summary>
        public void remove_SendRingMute(_IAPEvents_SendRingMuteEventHandler value) {
            System.Threading.Monitor.Enter(this);
            try {
                // Null list means no subscriptions and no connection point.
                if ((this.m_aEventSinkHelpers != null)) {
                    int count = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; (i < count); i = (i + 1)) {
                        AldeBex._IAPEvents_SinkHelper sinkHelper = ((AldeBex._IAPEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                        // Helpers for other events never match here because their SendRingMute
                        // field is null.
                        if (((sinkHelper.m_SendRingMuteDelegate != null) 
                                    && sinkHelper.m_SendRingMuteDelegate.Equals(value))) {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                            // More than one entry before removal leaves the point in use by
                            // others.
                            if ((count > 1)) {
                                break;
                            }
                            Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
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
        /// Subscribes a SendDelayDump handler through its own sink helper and cookie.
        /// </summary>
        public void add_SendDelayDump(_IAPEvents_SendDelayDumpEventHandler value) {
            System.Threading.Monitor.Enter(this);
            try {
                // Only the first add_ after construction or after teardown calls Init.
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                AldeBex._IAPEvents_SinkHelper pSinkHelper = new AldeBex._IAPEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(pSinkHelper, out cookie);
                pSinkHelper.m_dwCookie = cookie;
                // The single filled delegate field identifies this helper's event.
                pSinkHelper.m_SendDelayDumpDelegate = value;
                this.m_aEventSinkHelpers.Add(pSinkHelper);
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Removes the first SendDelayDump helper matching value; the list order decides which
        /// duplicate goes first.
        /// </summary>
        public void remove_SendDelayDump(_IAPEvents_SendDelayDumpEventHandler value) {
            System.Threading.Monitor.Enter(this);
            try {
                // Guards against calls with no subscriptions present.
                if ((this.m_aEventSinkHelpers != null)) {
                    int count = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; (i < count); i = (i + 1)) {
                        AldeBex._IAPEvents_SinkHelper sinkHelper = ((AldeBex._IAPEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                        // Matches on Delegate.Equals rather than reference identity.
                        if (((sinkHelper.m_SendDelayDumpDelegate != null) 
                                    && sinkHelper.m_SendDelayDumpDelegate.Equals(value))) {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                            // Teardown is skipped while other helpers remain in the list.
                            if ((count > 1)) {
                                break;
                            }
                            Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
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
        /// Adds a SendHandset handler by advising a fresh helper on the shared connection point.
        /// </summary>
        public void add_SendHandset(_IAPEvents_SendHandsetEventHandler value) {
            System.Threading.Monitor.Enter(this);
            try {
                // Lazily creates the connection point the helper is advised on.
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                AldeBex._IAPEvents_SinkHelper pSinkHelper = new AldeBex._IAPEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(pSinkHelper, out cookie);
                pSinkHelper.m_dwCookie = cookie;
                // The helper is matched later only through this field.
                pSinkHelper.m_SendHandsetDelegate = value;
                this.m_aEventSinkHelpers.Add(pSinkHelper);
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Unadvises the first SendHandset helper equal to value and resets the provider if that
        /// empties the list.
        /// </summary>
        public void remove_SendHandset(_IAPEvents_SendHandsetEventHandler value) {
            System.Threading.Monitor.Enter(this);
            try {
                // Skipped when no helper list exists.
                if ((this.m_aEventSinkHelpers != null)) {
                    int count = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; (i < count); i = (i + 1)) {
                        AldeBex._IAPEvents_SinkHelper sinkHelper = ((AldeBex._IAPEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                        // Only helpers created by add_SendHandset carry a non-null value here.
                        if (((sinkHelper.m_SendHandsetDelegate != null) 
                                    && sinkHelper.m_SendHandsetDelegate.Equals(value))) {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                            // Keeps the connection point while any other helper is still advised.
                            if ((count > 1)) {
                                break;
                            }
                            Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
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
        /// Registers a SendSpeaker handler via a new helper with its own advise cookie.
        /// </summary>
        public void add_SendSpeaker(_IAPEvents_SendSpeakerEventHandler value) {
            System.Threading.Monitor.Enter(this);
            try {
                // Init runs here only when no connection point is held.
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                AldeBex._IAPEvents_SinkHelper pSinkHelper = new AldeBex._IAPEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(pSinkHelper, out cookie);
                pSinkHelper.m_dwCookie = cookie;
                // Stored for later matching by remove_SendSpeaker.
                pSinkHelper.m_SendSpeakerDelegate = value;
                this.m_aEventSinkHelpers.Add(pSinkHelper);
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Finds and unadvises the first SendSpeaker helper equal to value; full teardown follows
        /// only for the last helper.
        /// </summary>
        public void remove_SendSpeaker(_IAPEvents_SendSpeakerEventHandler value) {
            System.Threading.Monitor.Enter(this);
            try {
                // No-op when there are no subscriptions.
                if ((this.m_aEventSinkHelpers != null)) {
                    int count = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; (i < count); i = (i + 1)) {
                        AldeBex._IAPEvents_SinkHelper sinkHelper = ((AldeBex._IAPEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                        // Helpers for other events are passed over since this field is null on
                        // them.
                        if (((sinkHelper.m_SendSpeakerDelegate != null) 
                                    && sinkHelper.m_SendSpeakerDelegate.Equals(value))) {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                            // count counts all helpers before removal, so 2 or more means one
                            // still remains.
                            if ((count > 1)) {
                                break;
                            }
                            Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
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
        /// Subscribes a SendLineState handler with its own helper; several handlers mean several
        /// advises.
        /// </summary>
        public void add_SendLineState(_IAPEvents_SendLineStateEventHandler value) {
            System.Threading.Monitor.Enter(this);
            try {
                // Sets up the connection point on first use or after a full teardown.
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                AldeBex._IAPEvents_SinkHelper pSinkHelper = new AldeBex._IAPEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(pSinkHelper, out cookie);
                pSinkHelper.m_dwCookie = cookie;
                // Marks this helper as a SendLineState subscription.
                pSinkHelper.m_SendLineStateDelegate = value;
                this.m_aEventSinkHelpers.Add(pSinkHelper);
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Removes one SendLineState subscription matching value and releases the connection point
        /// if none remain.
        /// </summary>
        public void remove_SendLineState(_IAPEvents_SendLineStateEventHandler value) {
            System.Threading.Monitor.Enter(this);
            try {
                // Returns early in effect when the list was never created or was reset.
                if ((this.m_aEventSinkHelpers != null)) {
                    int count = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; (i < count); i = (i + 1)) {
                        AldeBex._IAPEvents_SinkHelper sinkHelper = ((AldeBex._IAPEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                        // Equality check through Delegate.Equals, guarded against helpers of other
                        // events.
                        if (((sinkHelper.m_SendLineStateDelegate != null) 
                                    && sinkHelper.m_SendLineStateDelegate.Equals(value))) {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                            // Other helpers still need the point, so it is left in place.
                            if ((count > 1)) {
                                break;
                            }
                            Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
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
        /// Adds a SendSeizeLine handler via a separately advised sink helper.
        /// </summary>
        public void add_SendSeizeLine(_IAPEvents_SendSeizeLineEventHandler value) {
            System.Threading.Monitor.Enter(this);
            try {
                // Creates the shared connection point when absent.
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                AldeBex._IAPEvents_SinkHelper pSinkHelper = new AldeBex._IAPEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(pSinkHelper, out cookie);
                pSinkHelper.m_dwCookie = cookie;
                // The helper is later found by this delegate field alone.
                pSinkHelper.m_SendSeizeLineDelegate = value;
                this.m_aEventSinkHelpers.Add(pSinkHelper);
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Unadvises the first SendSeizeLine helper equal to value; an empty list afterwards
        /// triggers release and reset.
        /// </summary>
        public void remove_SendSeizeLine(_IAPEvents_SendSeizeLineEventHandler value) {
            System.Threading.Monitor.Enter(this);
            try {
                // Nothing is subscribed when this is null.
                if ((this.m_aEventSinkHelpers != null)) {
                    int count = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; (i < count); i = (i + 1)) {
                        AldeBex._IAPEvents_SinkHelper sinkHelper = ((AldeBex._IAPEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                        // Skips helpers whose SendSeizeLine slot is empty.
                        if (((sinkHelper.m_SendSeizeLineDelegate != null) 
                                    && sinkHelper.m_SendSeizeLineDelegate.Equals(value))) {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                            // Teardown waits until the last helper is removed.
                            if ((count > 1)) {
                                break;
                            }
                            Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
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
        /// Subscribes a SendRingLine handler with its own helper and cookie.
        /// </summary>
        public void add_SendRingLine(_IAPEvents_SendRingLineEventHandler value) {
            System.Threading.Monitor.Enter(this);
            try {
                // Lazily obtains the connection point under the lock.
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                AldeBex._IAPEvents_SinkHelper pSinkHelper = new AldeBex._IAPEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(pSinkHelper, out cookie);
                pSinkHelper.m_dwCookie = cookie;
                // Fills the SendRingLine slot for later matching.
                pSinkHelper.m_SendRingLineDelegate = value;
                this.m_aEventSinkHelpers.Add(pSinkHelper);
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Removes the first SendRingLine helper equal to value, then releases the connection point
        /// only if it was the last helper.
        /// </summary>
        public void remove_SendRingLine(_IAPEvents_SendRingLineEventHandler value) {
            System.Threading.Monitor.Enter(this);
            try {
                // Guards calls made with no live subscriptions.
                if ((this.m_aEventSinkHelpers != null)) {
                    int count = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; (i < count); i = (i + 1)) {
                        AldeBex._IAPEvents_SinkHelper sinkHelper = ((AldeBex._IAPEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                        // Only SendRingLine helpers are candidates.
                        if (((sinkHelper.m_SendRingLineDelegate != null) 
                                    && sinkHelper.m_SendRingLineDelegate.Equals(value))) {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                            // With other helpers still listed, the connection point is kept.
                            if ((count > 1)) {
                                break;
                            }
                            Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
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
        /// Adds a SendDropLine handler through a new sink helper advised on the shared point.
        /// </summary>
        public void add_SendDropLine(_IAPEvents_SendDropLineEventHandler value) {
            System.Threading.Monitor.Enter(this);
            try {
                // Init only when the connection point is currently null.
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                AldeBex._IAPEvents_SinkHelper pSinkHelper = new AldeBex._IAPEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(pSinkHelper, out cookie);
                pSinkHelper.m_dwCookie = cookie;
                // Identifies the helper as a SendDropLine subscription.
                pSinkHelper.m_SendDropLineDelegate = value;
                this.m_aEventSinkHelpers.Add(pSinkHelper);
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Unadvises the first SendDropLine helper equal to value and resets state if none remain.
        /// </summary>
        public void remove_SendDropLine(_IAPEvents_SendDropLineEventHandler value) {
            System.Threading.Monitor.Enter(this);
            try {
                // No effect without a helper list.
                if ((this.m_aEventSinkHelpers != null)) {
                    int count = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; (i < count); i = (i + 1)) {
                        AldeBex._IAPEvents_SinkHelper sinkHelper = ((AldeBex._IAPEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                        // Other events' helpers are ignored because this field is null for them.
                        if (((sinkHelper.m_SendDropLineDelegate != null) 
                                    && sinkHelper.m_SendDropLineDelegate.Equals(value))) {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                            // Keeps the point while other subscriptions exist.
                            if ((count > 1)) {
                                break;
                            }
                            Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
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
        /// Registers a SendAnswerLine handler with its own helper and advise cookie.
        /// </summary>
        public void add_SendAnswerLine(_IAPEvents_SendAnswerLineEventHandler value) {
            System.Threading.Monitor.Enter(this);
            try {
                // Reuses the point if already set up, else runs Init.
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                AldeBex._IAPEvents_SinkHelper pSinkHelper = new AldeBex._IAPEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(pSinkHelper, out cookie);
                pSinkHelper.m_dwCookie = cookie;
                // Stored so remove_SendAnswerLine can locate this helper.
                pSinkHelper.m_SendAnswerLineDelegate = value;
                this.m_aEventSinkHelpers.Add(pSinkHelper);
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Drops the first SendAnswerLine helper equal to value; the last removal releases the
        /// connection point.
        /// </summary>
        public void remove_SendAnswerLine(_IAPEvents_SendAnswerLineEventHandler value) {
            System.Threading.Monitor.Enter(this);
            try {
                // Skipped when nothing is subscribed.
                if ((this.m_aEventSinkHelpers != null)) {
                    int count = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; (i < count); i = (i + 1)) {
                        AldeBex._IAPEvents_SinkHelper sinkHelper = ((AldeBex._IAPEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                        // Compares only SendAnswerLine delegates.
                        if (((sinkHelper.m_SendAnswerLineDelegate != null) 
                                    && sinkHelper.m_SendAnswerLineDelegate.Equals(value))) {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                            // Teardown is deferred while other helpers remain.
                            if ((count > 1)) {
                                break;
                            }
                            Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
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
        /// Adds a SendSelectLine handler through a separately advised helper.
        /// </summary>
        public void add_SendSelectLine(_IAPEvents_SendSelectLineEventHandler value) {
            System.Threading.Monitor.Enter(this);
            try {
                // Creates the connection point on first need.
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                AldeBex._IAPEvents_SinkHelper pSinkHelper = new AldeBex._IAPEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(pSinkHelper, out cookie);
                pSinkHelper.m_dwCookie = cookie;
                // This slot alone marks the helper's event.
                pSinkHelper.m_SendSelectLineDelegate = value;
                this.m_aEventSinkHelpers.Add(pSinkHelper);
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Removes one SendSelectLine subscription equal to value, with full reset after the last
        /// helper.
        /// </summary>
        public void remove_SendSelectLine(_IAPEvents_SendSelectLineEventHandler value) {
            System.Threading.Monitor.Enter(this);
            try {
                // Does nothing without a list.
                if ((this.m_aEventSinkHelpers != null)) {
                    int count = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; (i < count); i = (i + 1)) {
                        AldeBex._IAPEvents_SinkHelper sinkHelper = ((AldeBex._IAPEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                        // Ignores helpers whose SendSelectLine delegate is null.
                        if (((sinkHelper.m_SendSelectLineDelegate != null) 
                                    && sinkHelper.m_SendSelectLineDelegate.Equals(value))) {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                            // Point kept while any other helper is still advised.
                            if ((count > 1)) {
                                break;
                            }
                            Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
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
        /// Subscribes a SendDialKey handler with its own helper and cookie.
        /// </summary>
        public void add_SendDialKey(_IAPEvents_SendDialKeyEventHandler value) {
            System.Threading.Monitor.Enter(this);
            try {
                // Obtains the connection point if none is held.
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                AldeBex._IAPEvents_SinkHelper pSinkHelper = new AldeBex._IAPEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(pSinkHelper, out cookie);
                pSinkHelper.m_dwCookie = cookie;
                // Records which handler this helper forwards to for SendDialKey.
                pSinkHelper.m_SendDialKeyDelegate = value;
                this.m_aEventSinkHelpers.Add(pSinkHelper);
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Unadvises the first SendDialKey helper matching value, releasing the point after the
        /// last one.
        /// </summary>
        public void remove_SendDialKey(_IAPEvents_SendDialKeyEventHandler value) {
            System.Threading.Monitor.Enter(this);
            try {
                // No subscriptions means nothing to remove.
                if ((this.m_aEventSinkHelpers != null)) {
                    int count = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; (i < count); i = (i + 1)) {
                        AldeBex._IAPEvents_SinkHelper sinkHelper = ((AldeBex._IAPEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                        // Only SendDialKey helpers can match.
                        if (((sinkHelper.m_SendDialKeyDelegate != null) 
                                    && sinkHelper.m_SendDialKeyDelegate.Equals(value))) {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                            // Leaves the point for the remaining helpers.
                            if ((count > 1)) {
                                break;
                            }
                            Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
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
        /// Adds a SendText handler via a fresh sink helper on the shared connection point.
        /// </summary>
        public void add_SendText(_IAPEvents_SendTextEventHandler value) {
            System.Threading.Monitor.Enter(this);
            try {
                // Init on first use or after teardown.
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                AldeBex._IAPEvents_SinkHelper pSinkHelper = new AldeBex._IAPEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(pSinkHelper, out cookie);
                pSinkHelper.m_dwCookie = cookie;
                // Fills the SendText slot for later matching.
                pSinkHelper.m_SendTextDelegate = value;
                this.m_aEventSinkHelpers.Add(pSinkHelper);
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Removes the first SendText helper equal to value; the final removal releases and resets.
        /// </summary>
        public void remove_SendText(_IAPEvents_SendTextEventHandler value) {
            System.Threading.Monitor.Enter(this);
            try {
                // Skipped when the list does not exist.
                if ((this.m_aEventSinkHelpers != null)) {
                    int count = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; (i < count); i = (i + 1)) {
                        AldeBex._IAPEvents_SinkHelper sinkHelper = ((AldeBex._IAPEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                        // Matches only helpers created by add_SendText.
                        if (((sinkHelper.m_SendTextDelegate != null) 
                                    && sinkHelper.m_SendTextDelegate.Equals(value))) {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                            // Keeps the point for other helpers still listed.
                            if ((count > 1)) {
                                break;
                            }
                            Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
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
        /// Registers a SendError handler with its own helper and advise cookie.
        /// </summary>
        public void add_SendError(_IAPEvents_SendErrorEventHandler value) {
            System.Threading.Monitor.Enter(this);
            try {
                // Sets up the connection point if it is null.
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                AldeBex._IAPEvents_SinkHelper pSinkHelper = new AldeBex._IAPEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(pSinkHelper, out cookie);
                pSinkHelper.m_dwCookie = cookie;
                // Marks the helper as a SendError subscription.
                pSinkHelper.m_SendErrorDelegate = value;
                this.m_aEventSinkHelpers.Add(pSinkHelper);
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Unadvises the first SendError helper equal to value and tears down after the last
        /// helper.
        /// </summary>
        public void remove_SendError(_IAPEvents_SendErrorEventHandler value) {
            System.Threading.Monitor.Enter(this);
            try {
                // No effect without subscriptions.
                if ((this.m_aEventSinkHelpers != null)) {
                    int count = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; (i < count); i = (i + 1)) {
                        AldeBex._IAPEvents_SinkHelper sinkHelper = ((AldeBex._IAPEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                        // Other events' helpers have this field null and are skipped.
                        if (((sinkHelper.m_SendErrorDelegate != null) 
                                    && sinkHelper.m_SendErrorDelegate.Equals(value))) {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                            // Teardown only when this removal empties the list.
                            if ((count > 1)) {
                                break;
                            }
                            Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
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
        /// Adds an EnumerateShowsForHostCallback handler through a new, separately advised helper.
        /// </summary>
        public void add_EnumerateShowsForHostCallback(_IAPEvents_EnumerateShowsForHostCallbackEventHandler value) {
            System.Threading.Monitor.Enter(this);
            try {
                // Creates the connection point on demand.
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                AldeBex._IAPEvents_SinkHelper pSinkHelper = new AldeBex._IAPEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(pSinkHelper, out cookie);
                pSinkHelper.m_dwCookie = cookie;
                // Stored so remove_EnumerateShowsForHostCallback can find this helper.
                pSinkHelper.m_EnumerateShowsForHostCallbackDelegate = value;
                this.m_aEventSinkHelpers.Add(pSinkHelper);
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Removes the first EnumerateShowsForHostCallback helper equal to value, releasing the
        /// point when it was the last one.
        /// </summary>
        public void remove_EnumerateShowsForHostCallback(_IAPEvents_EnumerateShowsForHostCallbackEventHandler value) {
            System.Threading.Monitor.Enter(this);
            try {
                // Nothing subscribed when the list is null.
                if ((this.m_aEventSinkHelpers != null)) {
                    int count = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; (i < count); i = (i + 1)) {
                        AldeBex._IAPEvents_SinkHelper sinkHelper = ((AldeBex._IAPEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                        // Only helpers for this event carry a non-null value in this field.
                        if (((sinkHelper.m_EnumerateShowsForHostCallbackDelegate != null) 
                                    && sinkHelper.m_EnumerateShowsForHostCallbackDelegate.Equals(value))) {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                            // The point stays while other helpers remain.
                            if ((count > 1)) {
                                break;
                            }
                            Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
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
        /// Only stores the container; no COM call is made until the first add_. The cast queries
        /// the wrapped object for IConnectionPointContainer and throws InvalidCastException if it
        /// does not support it.
        /// </summary>
        public _IAPEvents_EventProvider(object TypedObjectToWrap) {
            this.m_ConnectionPointContainer = ((System.Runtime.InteropServices.ComTypes.IConnectionPointContainer)(TypedObjectToWrap));
        }
        
        /// <summary>
        /// Runs Finalize immediately, then calls GC.SuppressFinalize so the collector does not run
        /// that finalizer a second time for this instance.
        /// </summary>
        public void Dispose() {
            this.Finalize();
            System.GC.SuppressFinalize(this);
        }
    }
}
