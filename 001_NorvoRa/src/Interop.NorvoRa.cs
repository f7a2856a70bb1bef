/*
 * Declares managed bindings to a COM error-management component, plus the connection-point
 * plumbing that turns its OnError callbacks into a .NET event. Subscribing through
 * __xnErrors_EventProvider.add_OnError looks up the container's connection point on first use. It
 * then creates one __xnErrors_SinkHelper per handler and registers it with Advise. The component
 * calls the helper's OnError, which forwards the six error values to the stored delegate.
 * remove_OnError unadvises the first helper holding an equal delegate, and once the last one goes
 * it releases the connection point so the next subscription looks it up again.
 */
namespace NorvoRa {
    using System;
    using System.Runtime.InteropServices;
    using VBA;
    /// <summary>
    /// Object handed to the connection point as the event sink; one instance exists per subscribed
    /// handler and holds both the handler and the cookie needed to unregister it.
    /// </summary>
    [ClassInterfaceAttribute(ClassInterfaceType.None)]
    [TypeLibTypeAttribute(TypeLibTypeFlags.FHidden)]
    public sealed class __xnErrors_SinkHelper : __xnErrors {
        
        /// <summary>
        /// Handler to invoke; it is still null between Advise and the assignment in add_OnError.
        /// </summary>
        public __xnErrors_OnErrorEventHandler m_OnErrorDelegate;
        
        /// <summary>
        /// Cookie returned by Advise and passed back to Unadvise in remove_OnError; it stays 0
        /// until Advise succeeds.
        /// </summary>
        public int m_dwCookie;
        
        public void OnError(int ErrNumber, string ErrDescription, string ErrSource, string ErrHelpFile, int ErrHelpContext, int LastDllError) {
            // A callback arriving before the delegate is assigned is ignored instead of throwing a
            // NullReferenceException.
            if ((this.m_OnErrorDelegate != null)) {
                this.m_OnErrorDelegate(ErrNumber, ErrDescription, ErrSource, ErrHelpFile, ErrHelpContext, LastDllError);
                return;
            }
        }
        
        /// <summary>
        /// Internal so that only code in this assembly creates helpers; both fields start empty and
        /// are filled after Advise.
        /// </summary>
        internal __xnErrors_SinkHelper() {
            this.m_dwCookie = 0;
            this.m_OnErrorDelegate = null;
        }
    }
    internal sealed partial class __xnErrors_EventProvider : __xnErrors_Event, System.IDisposable {
        /// <summary>
        /// Supplied by the constructor and used only by Init to locate the connection point.
        /// </summary>
        private System.Runtime.InteropServices.ComTypes.IConnectionPointContainer m_ConnectionPointContainer;
        /// <summary>
        /// Live sink helpers in subscription order; null before the first subscription and again
        /// after the last one is removed.
        /// </summary>
        private System.Collections.ArrayList m_aEventSinkHelpers;
        /// <summary>
        /// Null means not initialised, which add_OnError uses to decide whether to call Init.
        /// </summary>
        private System.Runtime.InteropServices.ComTypes.IConnectionPoint m_ConnectionPoint;
        /// <summary>
        /// Looks up the connection point for the event interface identified by the IID below and
        /// starts an empty helper list; it runs under the lock from add_OnError whenever no
        /// connection point is held.
        /// </summary>
        private void Init() {
            System.Runtime.InteropServices.ComTypes.IConnectionPoint pCP = null;
            System.Guid iid = new System.Guid(new byte[] {
                        216,
                        158,
                        187,
                        18,
                        18,
                        138,
                        192,
                        71,
                        171,
                        105,
                        53,
                        191,
                        99,
                        97,
                        101,
                        20});
            // A failing HRESULT here surfaces as an exception, leaving both fields unchanged.
            this.m_ConnectionPointContainer.FindConnectionPoint(ref iid, out pCP);
            this.m_ConnectionPoint = pCP;
            this.m_aEventSinkHelpers = new System.Collections.ArrayList();
        }
        
        public void add_OnError(__xnErrors_OnErrorEventHandler value) {
            // Locks on the provider itself so adds and removes cannot interleave on the connection
            // point and helper list.
            System.Threading.Monitor.Enter(this);
            try {
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                __xnErrors_SinkHelper sinkHelper = new __xnErrors_SinkHelper();
                int cookie = 0;
                // If Advise throws, the helper is never stored and the finally block still
                // releases the lock.
                this.m_ConnectionPoint.Advise(sinkHelper, out cookie);
                sinkHelper.m_dwCookie = cookie;
                // The delegate is set only after Advise, which is why the helper's OnError checks
                // for null.
                sinkHelper.m_OnErrorDelegate = value;
                // Each call adds a new helper, so subscribing the same delegate twice gives two
                // registrations and two calls per event.
                this.m_aEventSinkHelpers.Add(sinkHelper);
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        public void remove_OnError(__xnErrors_OnErrorEventHandler value) {
            System.Threading.Monitor.Enter(this);
            try {
                // Nothing to do if no subscription was made or all have already been removed.
                if ((this.m_aEventSinkHelpers != null)) {
                    int count = this.m_aEventSinkHelpers.Count;
                    int index = 0;
                    if ((0 < count)) {
                        do {
                            __xnErrors_SinkHelper sinkHelper = ((__xnErrors_SinkHelper)(this.m_aEventSinkHelpers[index]));
                            // Matches with Equals, so only the first helper with an equal delegate
                            // is removed; a delegate never added leaves everything unchanged.
                            if (((sinkHelper.m_OnErrorDelegate != null) 
                                        && sinkHelper.m_OnErrorDelegate.Equals(value))) {
                                this.m_aEventSinkHelpers.RemoveAt(index);
                                // The stored cookie tells the connection point which sink to drop.
                                this.m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                                // count is the size before removal, so count below 2 means the
                                // list is now empty; for example, with one helper count is 1, it
                                // is removed, the connection point is released and both fields
                                // reset so the next add_OnError calls Init again.
                                if ((count < 2)) {
                                    Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                    this.m_ConnectionPoint = null;
                                    this.m_aEventSinkHelpers = null;
                                }
                                // Stop after one removal, since the indexes have shifted after
                                // RemoveAt and count is stale.
                                break;
                            }
                            index = (index + 1);
                        }
                        while ((index < count));
                    }
                }
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        public __xnErrors_EventProvider(object pContainer) {
            // The cast throws InvalidCastException if the object is not an
            // IConnectionPointContainer; no COM call is made until the first subscription.
            this.m_ConnectionPointContainer = ((System.Runtime.InteropServices.ComTypes.IConnectionPointContainer)(pContainer));
            return;
        }
        /// <summary>
        /// Runs Finalize, then tells the garbage collector not to finalize this object again.
        /// </summary>
        public void Dispose() {
            this.Finalize();
            System.GC.SuppressFinalize(this);
        }
    }

    /// <summary>
    /// Signature shared by the managed event and the sink callback, with the three strings
    /// marshalled as BSTRs.
    /// </summary>
    [ComVisibleAttribute(false)]
public delegate void __xnErrors_OnErrorEventHandler([InAttribute()] int ErrNumber,
[InAttribute()] [MarshalAsAttribute(UnmanagedType.BStr)] string ErrDescription,
[InAttribute()] [MarshalAsAttribute(UnmanagedType.BStr)] string ErrSource,
[InAttribute()] [MarshalAsAttribute(UnmanagedType.BStr)] string ErrHelpFile,
[InAttribute()] int ErrHelpContext,
[InAttribute()] int LastDllError);
    /// <summary>
    /// Dispatch-only event interface that the component calls on each advised sink; OnError is
    /// reached through DispId 1.
    /// </summary>
    [ComImportAttribute()]
    [GuidAttribute("12BB9ED8-8A12-47C0-AB69-35BF63616514")]
[InterfaceTypeAttribute(ComInterfaceType.InterfaceIsIDispatch)]
[TypeLibTypeAttribute((short)4240)]
public interface __xnErrors {
        [PreserveSigAttribute()]
        [DispId(1)]
void OnError([InAttribute()] int ErrNumber,
[InAttribute()] [MarshalAsAttribute(UnmanagedType.BStr)] string ErrDescription,
[InAttribute()] [MarshalAsAttribute(UnmanagedType.BStr)] string ErrSource,
[InAttribute()] [MarshalAsAttribute(UnmanagedType.BStr)] string ErrHelpFile,
[InAttribute()] int ErrHelpContext,
[InAttribute()] int LastDllError);
}

    /// <summary>
    /// Members take the values 0 to 3 in declaration order.
    /// </summary>
    [GuidAttribute("EA581B87-1C78-40C8-92D4-7C61A81791ED")]
public enum eErrorsManager {
        iErrAutomatic,
        iErrUser,
        iErrCritical,
        iErrOther,
    }
    /// <summary>
    /// Return type of Monitoring and type of the Action property; members are numbered 0 to 3 in
    /// declaration order, so reordering them changes the values exchanged with COM.
    /// </summary>
    [GuidAttribute("0742E000-42F1-467E-9634-8F695C1E0552")]
public enum eErrorsManagement {
        iErrResume,
        iErrResumeNext,
        iErrAbort,
        iErrAsk,
    }
    /// <summary>
    /// Creatable COM class whose extern members are dispatched to the component;
    /// ComSourceInterfaces names __xnErrors as its event source, and OnError is exposed through
    /// __xnErrors_Event.
    /// </summary>
    [ComImportAttribute()]
[ComSourceInterfacesAttribute("NorvoRa.__xnErrors\0\0")]
[GuidAttribute("870F597B-A997-4652-98CF-B81266D0E99F")]
[ClassInterfaceAttribute(ClassInterfaceType.None)]
[TypeLibTypeAttribute(TypeLibTypeFlags.FCanCreate)]
public class xnErrorsClass : _xnErrors, xnErrors, __xnErrors_Event {
        
        public virtual extern event __xnErrors_OnErrorEventHandler OnError;
        
        [DispId(1610809360)]
[return: MarshalAsAttribute(UnmanagedType.BStr)]
public virtual extern  string WhoCreatedMe();
        
        /// <summary>
        /// bCustom defaults to false when omitted; objError is passed as an interface pointer and
        /// objApp as IDispatch.
        /// </summary>
        [DispId(1610809361)]
public virtual extern  eErrorsManagement Monitoring([InAttribute()] [MarshalAsAttribute(UnmanagedType.Interface)] ErrObject objError,
[InAttribute()] [MarshalAsAttribute(UnmanagedType.IDispatch)] object objApp,
[InAttribute()] [MarshalAsAttribute(UnmanagedType.BStr)] string sModuleName,
[InAttribute()] [MarshalAsAttribute(UnmanagedType.BStr)] string sFunctionName,
[InAttribute()] bool bCustom = false);
        
        [DispId(1610809362)]
public virtual extern  void ClearError();
        
        [DispId(1610809372)]
public virtual extern  void Finalize();
    }
    /// <summary>
    /// Interface listing the same four members with the same DispIds as the class, so calls through
    /// either reach the same members.
    /// </summary>
    [ComImportAttribute()]
[GuidAttribute("84102F8A-9F8F-42DA-9494-64A8B9059DA3")]
[TypeLibTypeAttribute((short)4304)]
public interface _xnErrors {
        [DispId(1610809360)]
[return: MarshalAsAttribute(UnmanagedType.BStr)]
string WhoCreatedMe();
        [DispId(1610809361)]
eErrorsManagement Monitoring([InAttribute()] [MarshalAsAttribute(UnmanagedType.Interface)] ErrObject objError,
[InAttribute()] [MarshalAsAttribute(UnmanagedType.IDispatch)] object objApp,
[InAttribute()] [MarshalAsAttribute(UnmanagedType.BStr)] string sModuleName,
[InAttribute()] [MarshalAsAttribute(UnmanagedType.BStr)] string sFunctionName,
[InAttribute()] bool bCustom = false);
        [DispId(1610809362)]
void ClearError();
        [DispId(1610809372)]
void Finalize();
    }

    /// <summary>
    /// Repeats the methods and adds read-write properties whose DispIds count down from 1745027087
    /// for StepName to 1745027072 for NeverAsk; getter and setter of each share one DispId, as COM
    /// property get/put pairs do.
    /// </summary>
    [ComImportAttribute()]
[GuidAttribute("BC623D0E-C08D-41B2-9067-8463919AA62B")]
[TypeLibTypeAttribute((short)16)]
public interface xnErrors___v0 {
        [DispId(1610809360)]
[return: MarshalAsAttribute(UnmanagedType.BStr)]
string WhoCreatedMe();
        [DispId(1610809361)]
eErrorsManagement Monitoring([InAttribute()] [MarshalAsAttribute(UnmanagedType.Interface)] ErrObject objError,
[InAttribute()] [MarshalAsAttribute(UnmanagedType.IDispatch)] object objApp,
[InAttribute()] [MarshalAsAttribute(UnmanagedType.BStr)] string sModuleName,
[InAttribute()] [MarshalAsAttribute(UnmanagedType.BStr)] string sFunctionName,
[InAttribute()] bool bCustom = false);
        [DispId(1610809362)]
void ClearError();
        
        [DispId(1745027087)]
string StepName
        {
            [DispId(1745027087)]
[return: MarshalAsAttribute(UnmanagedType.BStr)]
get;
            [DispId(1745027087)]
[param: InAttribute()]
[param: MarshalAsAttribute(UnmanagedType.BStr)]
set;
        }
        
        [DispId(1745027086)]
bool ShowDetails
        {
            [DispId(1745027086)]
get;
            [DispId(1745027086)]
[param: InAttribute()]
set;
        }
        
        [DispId(1745027085)]
string LogFile
        {
            [DispId(1745027085)]
[return: MarshalAsAttribute(UnmanagedType.BStr)]
get;
            [DispId(1745027085)]
[param: InAttribute()]
[param: MarshalAsAttribute(UnmanagedType.BStr)]
set;
        }
        
        [DispId(1745027084)]
string ExternalTag
        {
            [DispId(1745027084)]
[return: MarshalAsAttribute(UnmanagedType.BStr)]
get;
            [DispId(1745027084)]
[param: InAttribute()]
[param: MarshalAsAttribute(UnmanagedType.BStr)]
set;
        }
        
        [DispId(1745027083)]
string CustomText
        {
            [DispId(1745027083)]
[return: MarshalAsAttribute(UnmanagedType.BStr)]
get;
            [DispId(1745027083)]
[param: InAttribute()]
[param: MarshalAsAttribute(UnmanagedType.BStr)]
set;
        }
        
        [DispId(1745027082)]
eErrorsManagement Action
        {
            [DispId(1745027082)]
get;
            [DispId(1745027082)]
[param: InAttribute()]
set;
        }
        
        [DispId(1745027081)]
int ErrsCount
        {
            [DispId(1745027081)]
get;
            [DispId(1745027081)]
[param: InAttribute()]
set;
        }
        
        [DispId(1745027080)]
int MaxLogLength
        {
            [DispId(1745027080)]
get;
            [DispId(1745027080)]
[param: InAttribute()]
set;
        }
        
        [DispId(1745027079)]
string ErrDescription
        {
            [DispId(1745027079)]
[return: MarshalAsAttribute(UnmanagedType.BStr)]
get;
            [DispId(1745027079)]
[param: InAttribute()]
[param: MarshalAsAttribute(UnmanagedType.BStr)]
set;
        }
        
        [DispId(1745027078)]
string ErrHelpFile
        {
            [DispId(1745027078)]
[return: MarshalAsAttribute(UnmanagedType.BStr)]
get;
            [DispId(1745027078)]
[param: InAttribute()]
[param: MarshalAsAttribute(UnmanagedType.BStr)]
set;
        }
        
        [DispId(1745027077)]
string ErrSource
        {
            [DispId(1745027077)]
[return: MarshalAsAttribute(UnmanagedType.BStr)]
get;
            [DispId(1745027077)]
[param: InAttribute()]
[param: MarshalAsAttribute(UnmanagedType.BStr)]
set;
        }
        
        [DispId(1745027076)]
int ErrHelpContext
        {
            [DispId(1745027076)]
get;
            [DispId(1745027076)]
[param: InAttribute()]
set;
        }
        
        [DispId(1745027075)]
int ErrLastDllError
        {
            [DispId(1745027075)]
get;
            [DispId(1745027075)]
[param: InAttribute()]
set;
        }
        
        [DispId(1745027074)]
int ErrNumber
        {
            [DispId(1745027074)]
get;
            [DispId(1745027074)]
[param: InAttribute()]
set;
        }
        
        [DispId(1745027073)]
int ErrLine
        {
            [DispId(1745027073)]
get;
            [DispId(1745027073)]
[param: InAttribute()]
set;
        }
        
        [DispId(1745027072)]
bool NeverAsk
        {
            [DispId(1745027072)]
get;
            [DispId(1745027072)]
[param: InAttribute()]
set;
        }
        /// <summary>
        /// Keeps DispId 1610809372, matching Finalize on the class and on _xnErrors.
        /// </summary>
        [DispId(1610809372)]
void Finalize();
    }
}
