using System;
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;
using System.Collections;
using System.Runtime.InteropServices.ComTypes;

namespace WelraVan
{
    [TypeLibType(4240)]
    [ComImport()]
    [Guid("1E6A85C4-68C4-40F5-A8E0-2A50F65747A4")]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface __xnTimer
    {
        [DispId(1)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void OnTimer();
    }
     
    [ComVisible(false)]
    public delegate void __xnTimer_OnTimerEventHandler();

    [TypeLibType(TypeLibTypeFlags.FHidden)]
    [ClassInterface(ClassInterfaceType.None)]
    public sealed class __xnTimer_SinkHelper : __xnTimer
    {
        public __xnTimer_OnTimerEventHandler m_OnTimerDelegate = null;
        public int m_dwCookie = 0;

        internal __xnTimer_SinkHelper()
        {
        }

        #region __xnTimer Members
        public void OnTimer()
        {
                if (m_OnTimerDelegate != null) 
                {
                    m_OnTimerDelegate();
                    return;
                }
            }
        #endregion
    }
    sealed internal partial class __xnTimer_EventProvider : __xnTimer_Event, IDisposable
    {
        private IConnectionPointContainer m_ConnectionPointContainer;
        private ArrayList m_aEventSinkHelpers;
        private IConnectionPoint m_ConnectionPoint;
        private void Init()
        {
            IConnectionPoint pCP = null;
            Guid iid = new Guid(new byte[] { 0xC4, 0x85, 0x6A, 0x1E, 0xC4, 0x68, 0xF5, 0x40, 0xA8, 0xE0, 0x2A, 0x50, 0xF6, 0x57, 0x47, 0xA4 });
            this.m_ConnectionPointContainer.FindConnectionPoint(ref iid, out pCP);
            this.m_ConnectionPoint = pCP;
            this.m_aEventSinkHelpers = new ArrayList();
        }
        public void add_OnTimer(__xnTimer_OnTimerEventHandler handler)
        {
            lock (this)
            {
                if (this.m_ConnectionPoint == null)
                {
                    Init();
                }
                __xnTimer_SinkHelper helper = new __xnTimer_SinkHelper();
                Int32 cookie = 0;
                this.m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                helper.m_OnTimerDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
        }
         
        public void remove_OnTimer(__xnTimer_OnTimerEventHandler handler)
        {
            lock (this)
            {
                if (this.m_aEventSinkHelpers != null) {
                    Int32 count = this.m_aEventSinkHelpers.Count;
                    Int32 index = 0;
                    if (0 < count) {
                        do  {
                            __xnTimer_SinkHelper helper = (__xnTimer_SinkHelper)this.m_aEventSinkHelpers[index];
                            if ((helper.m_OnTimerDelegate != null) && helper.m_OnTimerDelegate.Equals(handler)) {
                                this.m_aEventSinkHelpers.RemoveAt(index);
                                this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                                if (count <= 1) {
                                    Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                    this.m_ConnectionPoint = null;
                                    this.m_aEventSinkHelpers = null;
                                }
                                break;
                            }
                            index = (index + 1);
                        } while (index < count);
                    }
                }
            }
        }


        #region __xnTimer_EventProvider Members
        public __xnTimer_EventProvider(Object pContainer)
        {
            this.m_ConnectionPointContainer = (IConnectionPointContainer)pContainer;
        }
         
        public void Dispose()
        {
            this.Finalize();
            System.GC.SuppressFinalize(this);
        }


        #endregion
    }

}
