/*
 * Connects .NET delegates to an outgoing COM event interface through the connection-point
 * protocol. The constructor keeps the source object as a connection-point container. The first
 * add_ call runs Init, which looks up the connection point for one fixed interface id and creates
 * the list of sink helpers. Each add_ call advises a new __cExport_SinkHelper that holds one
 * delegate and its cookie. The matching remove_ call finds the first helper with an equal
 * delegate, unadvises it, and if it was the last one releases the connection point so the next
 * add_ starts over. All add_, remove_ and Dispose calls lock the instance, so they never
 * interleave.
 */
namespace CW2007Export
{

    #pragma warning disable 162
    [global::System.Runtime.InteropServices.StructLayout(global::System.Runtime.InteropServices.LayoutKind.Auto, 
        CharSet = global::System.Runtime.InteropServices.CharSet.Auto)]
    internal sealed partial class __cExport_EventProvider : __cExport_Event, global::System.IDisposable
    {
        #region Constructor, Destructor
    
        /// <summary>
        /// Only stores the source, so no COM call happens until the first subscription. parent must
        /// implement IConnectionPointContainer or the cast throws InvalidCastException. A null
        /// parent passes the cast and fails later, when Init calls FindConnectionPoint on it.
        /// </summary>
        public __cExport_EventProvider(object parent)
        {
            // The container is kept for the life of this object and is not released anywhere here;
            // only the connection point it yields is released.
            this.m_ConnectionPointContainer = 
                ((global::System.Runtime.InteropServices.ComTypes.IConnectionPointContainer)(parent));
        }
    
        #endregion
    
        #region IDisposable Members
    
        /// <summary>
        /// Unadvises every helper and releases the connection point right away. It then suppresses
        /// finalization so the garbage collector does not run that cleanup a second time.
        /// </summary>
        public void Dispose()
        {
            // Takes the same instance lock as the add_ and remove_ methods, so teardown cannot run
            // while a subscription or removal is half done.
            global::System.Threading.Monitor.Enter(this);
            try
            {
                // A null connection point means no add_ call has succeeded yet, or the last helper
                // was already removed, or Dispose already ran. Init sets the connection point and
                // the list together, so a non-null connection point implies the list exists.
                if (this.m_ConnectionPoint != null)
                {
                    int count = this.m_aEventSinkHelpers.Count;
                    // Helpers are unadvised in the order they were added. The list is not shrunk
                    // inside the loop, so the count taken before it stays valid.
                    for (int i = 0; i < count; i++)
                    {
                        __cExport_SinkHelper pSinkHelper = (__cExport_SinkHelper)this.m_aEventSinkHelpers[i];
                        // Each helper is disconnected by the cookie that Advise returned for it,
                        // since the cookie is the only handle the connection point accepts.
                        this.m_ConnectionPoint.Unadvise(pSinkHelper.m_dwCookie);
                    }
                    // ReleaseComObject drops the runtime wrapper's reference on the connection
                    // point. Nulling both fields afterwards makes a second Dispose a no-op, and
                    // lets a later add_ call rebuild everything through Init.
                    global::System.Runtime.InteropServices.Marshal.ReleaseComObject(
                        this.m_ConnectionPoint);
                    this.m_ConnectionPoint = null;
                    this.m_aEventSinkHelpers = null;
                }
            }
            finally
            {
                global::System.Threading.Monitor.Exit(this);
            }
            global::System.GC.SuppressFinalize(this);
        }
    
        #endregion
    
        /// <summary>
        /// Called only from the add_ methods, while the lock is held and the connection point is
        /// null. If FindConnectionPoint throws, the field stays null and no list is created, so the
        /// next add_ call tries again from scratch.
        /// </summary>
        void Init()
        {
            global::System.Runtime.InteropServices.ComTypes.IConnectionPoint tmp = null;
    
            // The Guid(byte[]) constructor needs exactly 16 bytes and reads its first three groups
            // in little-endian order, so the bytes are not the textual GUID read left to right.
            global::System.Guid tmpGuid = new System.Guid(
                new byte[] {
                    227,109,144,165,199,209,12,73,134,19,251,73,140,147,8,76});
    
            // Asks the container for the connection point of the event interface with this IID;
            // the result comes back through the out parameter.
            this.m_ConnectionPointContainer.FindConnectionPoint(
                ref tmpGuid, out tmp);
    
            // Assigned only after the lookup returns, so a failed lookup leaves the object in its
            // unsubscribed state.
            this.m_ConnectionPoint = 
                tmp;
    
            // A new empty list replaces any earlier one. Each entry will be one sink helper with
            // one cookie.
            this.m_aEventSinkHelpers = new global::System.Collections.ArrayList();
        }
    
        #region Event __cExport_BeginTraverseNotifyEventHandler
    
        /// <summary>
        /// Subscribes one delegate by giving it its own sink helper and advising that helper
        /// separately. N subscriptions across all the events give N connections and N cookies, and
        /// the same delegate added twice gets two helpers and is called twice per event. The
        /// attribute demands FullTrust from callers under code access security.
        /// </summary>
        [global::System.Security.Permissions.PermissionSetAttribute(
            global::System.Security.Permissions.SecurityAction.Demand, Name = "FullTrust")]
        public void add_BeginTraverseNotify(__cExport_BeginTraverseNotifyEventHandler pDelegate)
        {
            global::System.Threading.Monitor.Enter(this);
            try
            {
                // True for the first subscription ever, and again for the first one after the last
                // helper was removed or Dispose ran.
                if (this.m_ConnectionPoint == null)
                {
                    this.Init();
                }
                __cExport_SinkHelper pSinkHelper = new __cExport_SinkHelper();
                int cookie = 0;
                // Advise hands the helper to the COM source, which returns the cookie for this
                // connection. If Advise throws, the helper is never added to the list, but the
                // connection point set by Init stays in place.
                this.m_ConnectionPoint.Advise(pSinkHelper, out cookie);
                pSinkHelper.m_dwCookie = cookie;
                // Only this one delegate slot is set, so the helper carries just this event's
                // delegate. The remove_ methods rely on that when each tests only its own slot.
                pSinkHelper.m_BeginTraverseNotifyDelegate = pDelegate;
                // The list keeps subscription order, and that order decides which helper a remove_
                // call finds first.
                this.m_aEventSinkHelpers.Add(pSinkHelper);
            }
            finally
            {
                global::System.Threading.Monitor.Exit(this);
            }
        }
    
        /// <summary>
        /// Removes at most one subscription: the first helper, in subscription order, whose
        /// BeginTraverseNotify delegate equals pDelegate. Delegate equality compares target and
        /// method, so a new delegate built from the same method on the same object still matches. A
        /// null list or no match changes nothing.
        /// </summary>
        [global::System.Security.Permissions.PermissionSetAttribute(
            global::System.Security.Permissions.SecurityAction.Demand, Name = "FullTrust")]
        public void remove_BeginTraverseNotify(__cExport_BeginTraverseNotifyEventHandler pDelegate)
        {
            global::System.Threading.Monitor.Enter(this);
            try
            {
                // The list is null before any subscription and after the last one was removed or
                // Dispose ran.
                if (this.m_aEventSinkHelpers != null)
                {
                    // length is the count before removal. The loop breaks right after RemoveAt, so
                    // the shifted indexes are never read.
                    int length = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; i < length; i++)
                    {
                        __cExport_SinkHelper pSinkHelper = (__cExport_SinkHelper)this.m_aEventSinkHelpers[i];
                        if (pSinkHelper.m_BeginTraverseNotifyDelegate != null &&
                            pSinkHelper.m_BeginTraverseNotifyDelegate.Equals(pDelegate))
                        {
                            // The helper leaves the list before Unadvise is called, so if Unadvise
                            // throws, the entry is already gone.
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(pSinkHelper.m_dwCookie);
                            // length <= 1 means the removed helper was the only one left. With
                            // three helpers, removing one leaves two and the connection point
                            // stays. With one helper, the list empties, the connection point is
                            // released and both fields go null, so the next add_ call runs Init
                            // again.
                            if (length <= 1)
                            {
                                global::System.Runtime.InteropServices.Marshal.ReleaseComObject(
                                    this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                            }
                            break;
                        }
                    }
                }
            }
            finally
            {
                global::System.Threading.Monitor.Exit(this);
            }
        }
        #endregion
    
        #region Event __cExport_StartTraverseNotifyEventHandler
    
        /// <summary>
        /// Follows the same steps as add_BeginTraverseNotify, but stores the delegate in the
        /// StartTraverseNotify slot of the new helper.
        /// </summary>
        [global::System.Security.Permissions.PermissionSetAttribute(
            global::System.Security.Permissions.SecurityAction.Demand, Name = "FullTrust")]
        public void add_StartTraverseNotify(__cExport_StartTraverseNotifyEventHandler pDelegate)
        {
            global::System.Threading.Monitor.Enter(this);
            try
            {
                if (this.m_ConnectionPoint == null)
                {
                    this.Init();
                }
                __cExport_SinkHelper pSinkHelper = new __cExport_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(pSinkHelper, out cookie);
                pSinkHelper.m_dwCookie = cookie;
                pSinkHelper.m_StartTraverseNotifyDelegate = pDelegate;
                this.m_aEventSinkHelpers.Add(pSinkHelper);
            }
            finally
            {
                global::System.Threading.Monitor.Exit(this);
            }
        }
    
        /// <summary>
        /// Only helpers whose StartTraverseNotify slot is set can match. A helper created for
        /// another event has a null slot here and is skipped even if it holds the same delegate in
        /// its own slot.
        /// </summary>
        [global::System.Security.Permissions.PermissionSetAttribute(
            global::System.Security.Permissions.SecurityAction.Demand, Name = "FullTrust")]
        public void remove_StartTraverseNotify(__cExport_StartTraverseNotifyEventHandler pDelegate)
        {
            global::System.Threading.Monitor.Enter(this);
            try
            {
                if (this.m_aEventSinkHelpers != null)
                {
                    int length = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; i < length; i++)
                    {
                        __cExport_SinkHelper pSinkHelper = (__cExport_SinkHelper)this.m_aEventSinkHelpers[i];
                        if (pSinkHelper.m_StartTraverseNotifyDelegate != null &&
                            pSinkHelper.m_StartTraverseNotifyDelegate.Equals(pDelegate))
                        {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(pSinkHelper.m_dwCookie);
                            // The release test counts helpers of every event, not only this one,
                            // so the connection point stays while any other subscription remains.
                            if (length <= 1)
                            {
                                global::System.Runtime.InteropServices.Marshal.ReleaseComObject(
                                    this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                            }
                            break;
                        }
                    }
                }
            }
            finally
            {
                global::System.Threading.Monitor.Exit(this);
            }
        }
        #endregion
    
        #region Event __cExport_StartSubAssemblyEventHandler
    
        /// <summary>
        /// Advises again even when the connection point already exists. Helpers share nothing
        /// except that connection point.
        /// </summary>
        [global::System.Security.Permissions.PermissionSetAttribute(
            global::System.Security.Permissions.SecurityAction.Demand, Name = "FullTrust")]
        public void add_StartSubAssembly(__cExport_StartSubAssemblyEventHandler pDelegate)
        {
            global::System.Threading.Monitor.Enter(this);
            try
            {
                if (this.m_ConnectionPoint == null)
                {
                    this.Init();
                }
                __cExport_SinkHelper pSinkHelper = new __cExport_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(pSinkHelper, out cookie);
                pSinkHelper.m_dwCookie = cookie;
                pSinkHelper.m_StartSubAssemblyDelegate = pDelegate;
                this.m_aEventSinkHelpers.Add(pSinkHelper);
            }
            finally
            {
                global::System.Threading.Monitor.Exit(this);
            }
        }
    
        /// <summary>
        /// Removes the first helper whose StartSubAssembly delegate equals pDelegate, with the same
        /// list, cookie and release handling as the other remove_ methods.
        /// </summary>
        [global::System.Security.Permissions.PermissionSetAttribute(
            global::System.Security.Permissions.SecurityAction.Demand, Name = "FullTrust")]
        public void remove_StartSubAssembly(__cExport_StartSubAssemblyEventHandler pDelegate)
        {
            global::System.Threading.Monitor.Enter(this);
            try
            {
                if (this.m_aEventSinkHelpers != null)
                {
                    int length = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; i < length; i++)
                    {
                        __cExport_SinkHelper pSinkHelper = (__cExport_SinkHelper)this.m_aEventSinkHelpers[i];
                        if (pSinkHelper.m_StartSubAssemblyDelegate != null &&
                            pSinkHelper.m_StartSubAssemblyDelegate.Equals(pDelegate))
                        {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(pSinkHelper.m_dwCookie);
                            // Only reached after a match, so the release happens only when this
                            // removal empties the list.
                            if (length <= 1)
                            {
                                global::System.Runtime.InteropServices.Marshal.ReleaseComObject(
                                    this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                            }
                            break;
                        }
                    }
                }
            }
            finally
            {
                global::System.Threading.Monitor.Exit(this);
            }
        }
        #endregion
    
        #region Event __cExport_SubAssemblyFinishedEventHandler
    
        /// <summary>
        /// The SubAssemblyFinished delegate is stored only after Advise has returned its cookie. A
        /// failed Advise therefore leaves no partly filled helper in the list.
        /// </summary>
        [global::System.Security.Permissions.PermissionSetAttribute(
            global::System.Security.Permissions.SecurityAction.Demand, Name = "FullTrust")]
        public void add_SubAssemblyFinished(__cExport_SubAssemblyFinishedEventHandler pDelegate)
        {
            global::System.Threading.Monitor.Enter(this);
            try
            {
                if (this.m_ConnectionPoint == null)
                {
                    this.Init();
                }
                __cExport_SinkHelper pSinkHelper = new __cExport_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(pSinkHelper, out cookie);
                pSinkHelper.m_dwCookie = cookie;
                pSinkHelper.m_SubAssemblyFinishedDelegate = pDelegate;
                this.m_aEventSinkHelpers.Add(pSinkHelper);
            }
            finally
            {
                global::System.Threading.Monitor.Exit(this);
            }
        }
    
        /// <summary>
        /// A delegate that was never added, or was already removed, finds no match, and the call
        /// returns without touching COM.
        /// </summary>
        [global::System.Security.Permissions.PermissionSetAttribute(
            global::System.Security.Permissions.SecurityAction.Demand, Name = "FullTrust")]
        public void remove_SubAssemblyFinished(__cExport_SubAssemblyFinishedEventHandler pDelegate)
        {
            global::System.Threading.Monitor.Enter(this);
            try
            {
                if (this.m_aEventSinkHelpers != null)
                {
                    int length = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; i < length; i++)
                    {
                        __cExport_SinkHelper pSinkHelper = (__cExport_SinkHelper)this.m_aEventSinkHelpers[i];
                        if (pSinkHelper.m_SubAssemblyFinishedDelegate != null &&
                            pSinkHelper.m_SubAssemblyFinishedDelegate.Equals(pDelegate))
                        {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(pSinkHelper.m_dwCookie);
                            // Before this test the helper was already removed and unadvised, so
                            // the release only ends the container-wide connection.
                            if (length <= 1)
                            {
                                global::System.Runtime.InteropServices.Marshal.ReleaseComObject(
                                    this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                            }
                            break;
                        }
                    }
                }
            }
            finally
            {
                global::System.Threading.Monitor.Exit(this);
            }
        }
        #endregion
    
        #region Event __cExport_MainAssemblyFinishedEventHandler
    
        /// <summary>
        /// Subscribes a MainAssemblyFinished delegate. A new helper and cookie are created for each
        /// call, even for a delegate that is already subscribed.
        /// </summary>
        [global::System.Security.Permissions.PermissionSetAttribute(
            global::System.Security.Permissions.SecurityAction.Demand, Name = "FullTrust")]
        public void add_MainAssemblyFinished(__cExport_MainAssemblyFinishedEventHandler pDelegate)
        {
            global::System.Threading.Monitor.Enter(this);
            try
            {
                if (this.m_ConnectionPoint == null)
                {
                    this.Init();
                }
                __cExport_SinkHelper pSinkHelper = new __cExport_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(pSinkHelper, out cookie);
                pSinkHelper.m_dwCookie = cookie;
                pSinkHelper.m_MainAssemblyFinishedDelegate = pDelegate;
                this.m_aEventSinkHelpers.Add(pSinkHelper);
            }
            finally
            {
                global::System.Threading.Monitor.Exit(this);
            }
        }
    
        /// <summary>
        /// When the same delegate was added twice, each call removes one of the two helpers, the
        /// earlier one first.
        /// </summary>
        [global::System.Security.Permissions.PermissionSetAttribute(
            global::System.Security.Permissions.SecurityAction.Demand, Name = "FullTrust")]
        public void remove_MainAssemblyFinished(__cExport_MainAssemblyFinishedEventHandler pDelegate)
        {
            global::System.Threading.Monitor.Enter(this);
            try
            {
                if (this.m_aEventSinkHelpers != null)
                {
                    int length = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; i < length; i++)
                    {
                        __cExport_SinkHelper pSinkHelper = (__cExport_SinkHelper)this.m_aEventSinkHelpers[i];
                        if (pSinkHelper.m_MainAssemblyFinishedDelegate != null &&
                            pSinkHelper.m_MainAssemblyFinishedDelegate.Equals(pDelegate))
                        {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(pSinkHelper.m_dwCookie);
                            // After this release, m_aEventSinkHelpers is null, and later remove_
                            // calls return at the null check until something is added again.
                            if (length <= 1)
                            {
                                global::System.Runtime.InteropServices.Marshal.ReleaseComObject(
                                    this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                            }
                            break;
                        }
                    }
                }
            }
            finally
            {
                global::System.Threading.Monitor.Exit(this);
            }
        }
        #endregion
    
        #region Event __cExport_FinishTraverseNotifyEventHandler
    
        /// <summary>
        /// Subscribes a FinishTraverseNotify delegate with the same lazy Init, Advise and append
        /// sequence as the other add_ methods.
        /// </summary>
        [global::System.Security.Permissions.PermissionSetAttribute(
            global::System.Security.Permissions.SecurityAction.Demand, Name = "FullTrust")]
        public void add_FinishTraverseNotify(__cExport_FinishTraverseNotifyEventHandler pDelegate)
        {
            global::System.Threading.Monitor.Enter(this);
            try
            {
                if (this.m_ConnectionPoint == null)
                {
                    this.Init();
                }
                __cExport_SinkHelper pSinkHelper = new __cExport_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(pSinkHelper, out cookie);
                pSinkHelper.m_dwCookie = cookie;
                pSinkHelper.m_FinishTraverseNotifyDelegate = pDelegate;
                this.m_aEventSinkHelpers.Add(pSinkHelper);
            }
            finally
            {
                global::System.Threading.Monitor.Exit(this);
            }
        }
    
        /// <summary>
        /// Removes one FinishTraverseNotify subscription, matched by delegate equality on that slot
        /// alone.
        /// </summary>
        [global::System.Security.Permissions.PermissionSetAttribute(
            global::System.Security.Permissions.SecurityAction.Demand, Name = "FullTrust")]
        public void remove_FinishTraverseNotify(__cExport_FinishTraverseNotifyEventHandler pDelegate)
        {
            global::System.Threading.Monitor.Enter(this);
            try
            {
                if (this.m_aEventSinkHelpers != null)
                {
                    int length = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; i < length; i++)
                    {
                        __cExport_SinkHelper pSinkHelper = (__cExport_SinkHelper)this.m_aEventSinkHelpers[i];
                        if (pSinkHelper.m_FinishTraverseNotifyDelegate != null &&
                            pSinkHelper.m_FinishTraverseNotifyDelegate.Equals(pDelegate))
                        {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(pSinkHelper.m_dwCookie);
                            if (length <= 1)
                            {
                                global::System.Runtime.InteropServices.Marshal.ReleaseComObject(
                                    this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                            }
                            break;
                        }
                    }
                }
            }
            finally
            {
                global::System.Threading.Monitor.Exit(this);
            }
        }
        #endregion
    
        #region Event __cExport_ReportStatusEventHandler
    
        /// <summary>
        /// Subscribes a ReportStatus delegate. The instance lock is held across Init and Advise, so
        /// two threads cannot both build the connection point.
        /// </summary>
        [global::System.Security.Permissions.PermissionSetAttribute(
            global::System.Security.Permissions.SecurityAction.Demand, Name = "FullTrust")]
        public void add_ReportStatus(__cExport_ReportStatusEventHandler pDelegate)
        {
            global::System.Threading.Monitor.Enter(this);
            try
            {
                if (this.m_ConnectionPoint == null)
                {
                    this.Init();
                }
                __cExport_SinkHelper pSinkHelper = new __cExport_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(pSinkHelper, out cookie);
                pSinkHelper.m_dwCookie = cookie;
                pSinkHelper.m_ReportStatusDelegate = pDelegate;
                this.m_aEventSinkHelpers.Add(pSinkHelper);
            }
            finally
            {
                global::System.Threading.Monitor.Exit(this);
            }
        }
    
        /// <summary>
        /// Removes the first ReportStatus helper that matches pDelegate and unadvises it with its
        /// stored cookie.
        /// </summary>
        [global::System.Security.Permissions.PermissionSetAttribute(
            global::System.Security.Permissions.SecurityAction.Demand, Name = "FullTrust")]
        public void remove_ReportStatus(__cExport_ReportStatusEventHandler pDelegate)
        {
            global::System.Threading.Monitor.Enter(this);
            try
            {
                if (this.m_aEventSinkHelpers != null)
                {
                    int length = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; i < length; i++)
                    {
                        __cExport_SinkHelper pSinkHelper = (__cExport_SinkHelper)this.m_aEventSinkHelpers[i];
                        if (pSinkHelper.m_ReportStatusDelegate != null &&
                            pSinkHelper.m_ReportStatusDelegate.Equals(pDelegate))
                        {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(pSinkHelper.m_dwCookie);
                            if (length <= 1)
                            {
                                global::System.Runtime.InteropServices.Marshal.ReleaseComObject(
                                    this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                            }
                            break;
                        }
                    }
                }
            }
            finally
            {
                global::System.Threading.Monitor.Exit(this);
            }
        }
        #endregion
    
        #region Event __cExport_ValidateComponentEventHandler
    
        /// <summary>
        /// Subscribes a ValidateComponent delegate with its own helper and cookie.
        /// </summary>
        [global::System.Security.Permissions.PermissionSetAttribute(
            global::System.Security.Permissions.SecurityAction.Demand, Name = "FullTrust")]
        public void add_ValidateComponent(__cExport_ValidateComponentEventHandler pDelegate)
        {
            global::System.Threading.Monitor.Enter(this);
            try
            {
                if (this.m_ConnectionPoint == null)
                {
                    this.Init();
                }
                __cExport_SinkHelper pSinkHelper = new __cExport_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(pSinkHelper, out cookie);
                pSinkHelper.m_dwCookie = cookie;
                pSinkHelper.m_ValidateComponentDelegate = pDelegate;
                this.m_aEventSinkHelpers.Add(pSinkHelper);
            }
            finally
            {
                global::System.Threading.Monitor.Exit(this);
            }
        }
    
        /// <summary>
        /// Removes one ValidateComponent subscription. As in every remove_ method, a non-null list
        /// implies a non-null connection point, so the Unadvise call has a target.
        /// </summary>
        [global::System.Security.Permissions.PermissionSetAttribute(
            global::System.Security.Permissions.SecurityAction.Demand, Name = "FullTrust")]
        public void remove_ValidateComponent(__cExport_ValidateComponentEventHandler pDelegate)
        {
            global::System.Threading.Monitor.Enter(this);
            try
            {
                if (this.m_aEventSinkHelpers != null)
                {
                    int length = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; i < length; i++)
                    {
                        __cExport_SinkHelper pSinkHelper = (__cExport_SinkHelper)this.m_aEventSinkHelpers[i];
                        if (pSinkHelper.m_ValidateComponentDelegate != null &&
                            pSinkHelper.m_ValidateComponentDelegate.Equals(pDelegate))
                        {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(pSinkHelper.m_dwCookie);
                            // An empty list never survives this branch, so a non-null list always
                            // has at least one helper.
                            if (length <= 1)
                            {
                                global::System.Runtime.InteropServices.Marshal.ReleaseComObject(
                                    this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                            }
                            break;
                        }
                    }
                }
            }
            finally
            {
                global::System.Threading.Monitor.Exit(this);
            }
        }
        #endregion
    
        #region Fields
    
        /// <summary>
        /// Source object passed to the constructor. It is used only by Init to look up the
        /// connection point.
        /// </summary>
        private global::System.Runtime.InteropServices.ComTypes.IConnectionPointContainer m_ConnectionPointContainer;
        /// <summary>
        /// Sink helpers in subscription order, one per add_ call that got through Advise. It is
        /// null when nothing is subscribed, and every entry is a __cExport_SinkHelper, as the casts
        /// in the loops require.
        /// </summary>
        private global::System.Collections.ArrayList m_aEventSinkHelpers;
        /// <summary>
        /// Connection point for the event interface. It is non-null from the first successful
        /// lookup in Init until the last remove_ or Dispose releases it.
        /// </summary>
        private global::System.Runtime.InteropServices.ComTypes.IConnectionPoint m_ConnectionPoint;
        #endregion
    }
    #pragma warning restore 162
}
