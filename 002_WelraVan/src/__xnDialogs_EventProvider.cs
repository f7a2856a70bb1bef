using System;
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;
using System.Collections;
using System.Runtime.InteropServices.ComTypes;

namespace WelraVan
{
    [TypeLibType(4240)]
    [ComImport()]
    [Guid("6F4EBD24-7828-404D-B2A0-299EB48580A1")]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface __xnDialogs
    {
        [DispId(1)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void WMCommand([In] int hDlg, [In, Out] ref int wParam, [In, Out] ref int lParam);
         
        [DispId(2)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void InitDialog([In] int hDlg);
         
        [DispId(3)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void FileChange([In] int hDlg);
         
        [DispId(4)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void FolderChange([In] int hDlg);
         
        [DispId(5)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void DialogOK([In, Out] ref bool bCancel);
         
        [DispId(6)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void TypeChange([In] int hDlg);
         
        [DispId(7)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void DialogClose();
    }
     
    [ComVisible(false)]
    public delegate void __xnDialogs_WMCommandEventHandler([In] int hDlg, [In, Out] ref int wParam, [In, Out] ref int lParam);
     
    [ComVisible(false)]
    public delegate void __xnDialogs_InitDialogEventHandler([In] int hDlg);
     
    [ComVisible(false)]
    public delegate void __xnDialogs_FileChangeEventHandler([In] int hDlg);
     
    [ComVisible(false)]
    public delegate void __xnDialogs_FolderChangeEventHandler([In] int hDlg);
     
    [ComVisible(false)]
    public delegate void __xnDialogs_DialogOKEventHandler([In, Out] ref bool bCancel);
     
    [ComVisible(false)]
    public delegate void __xnDialogs_TypeChangeEventHandler([In] int hDlg);
     
    [ComVisible(false)]
    public delegate void __xnDialogs_DialogCloseEventHandler();

    [ClassInterface(ClassInterfaceType.None)]
    [TypeLibType(TypeLibTypeFlags.FHidden)]
    public sealed class __xnDialogs_SinkHelper : __xnDialogs
    {
        public __xnDialogs_WMCommandEventHandler m_WMCommandDelegate = null;
        public __xnDialogs_InitDialogEventHandler m_InitDialogDelegate = null;
        public __xnDialogs_FileChangeEventHandler m_FileChangeDelegate = null;
        public __xnDialogs_FolderChangeEventHandler m_FolderChangeDelegate = null;
        public __xnDialogs_DialogOKEventHandler m_DialogOKDelegate = null;
        public __xnDialogs_TypeChangeEventHandler m_TypeChangeDelegate = null;
        public __xnDialogs_DialogCloseEventHandler m_DialogCloseDelegate = null;
        public int m_dwCookie = 0;

        internal __xnDialogs_SinkHelper()
        {
        }

        #region __xnDialogs Members
        public void WMCommand([In] int hDlg, [In, Out] ref int wParam, [In, Out] ref int lParam)
        {
                if (m_WMCommandDelegate != null) 
                {
                    m_WMCommandDelegate(hDlg, ref wParam, ref lParam);
                    return;
                }
            }
        public void InitDialog([In] int hDlg)
        {
                if (m_InitDialogDelegate != null) 
                {
                    m_InitDialogDelegate(hDlg);
                    return;
                }
            }
        public void FileChange([In] int hDlg)
        {
                if (m_FileChangeDelegate != null) 
                {
                    m_FileChangeDelegate(hDlg);
                    return;
                }
            }
        public void FolderChange([In] int hDlg)
        {
                if (m_FolderChangeDelegate != null) 
                {
                    m_FolderChangeDelegate(hDlg);
                    return;
                }
            }
        public void DialogOK([In, Out] ref bool bCancel)
        {
                if (m_DialogOKDelegate != null) 
                {
                    m_DialogOKDelegate(ref bCancel);
                    return;
                }
            }
        public void TypeChange([In] int hDlg)
        {
                if (m_TypeChangeDelegate != null) 
                {
                    m_TypeChangeDelegate(hDlg);
                    return;
                }
            }
        public void DialogClose()
        {

                if (m_DialogCloseDelegate != null) 
                {
                    m_DialogCloseDelegate();
                    return;
                }
            }
        #endregion
    }

sealed internal partial class __xnDialogs_EventProvider : __xnDialogs_Event, IDisposable
    {
        private IConnectionPointContainer m_ConnectionPointContainer;
        private ArrayList m_aEventSinkHelpers;
        private IConnectionPoint m_ConnectionPoint;
        private void Init()
        {
            IConnectionPoint pCP = null;
            Guid iid = new Guid(new byte[] { 0x24, 0xBD, 0x4E, 0x6F, 0x28, 0x78, 0x4D, 0x40, 0xB2, 0xA0, 0x29, 0x9E, 0xB4, 0x85, 0x80, 0xA1 });
            this.m_ConnectionPointContainer.FindConnectionPoint(ref iid, out pCP);
            this.m_ConnectionPoint = pCP;
            this.m_aEventSinkHelpers = new ArrayList();
        }
        public void add_WMCommand(__xnDialogs_WMCommandEventHandler handler)
        {
            lock (this)
            {
                if (this.m_ConnectionPoint == null)
                {
                    Init();
                }
                __xnDialogs_SinkHelper helper = new __xnDialogs_SinkHelper();
                Int32 cookie = 0;
                this.m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                helper.m_WMCommandDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
        }
         
        public void remove_WMCommand(__xnDialogs_WMCommandEventHandler handler)
        {
            lock (this)
            {
                if (this.m_aEventSinkHelpers != null) {
                    Int32 count = this.m_aEventSinkHelpers.Count;
                    Int32 index = 0;
                    if (0 < count) {
                        do  {
                            __xnDialogs_SinkHelper helper = (__xnDialogs_SinkHelper)this.m_aEventSinkHelpers[index];
                            if ((helper.m_WMCommandDelegate != null) && helper.m_WMCommandDelegate.Equals(handler)) {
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
        public void add_InitDialog(__xnDialogs_InitDialogEventHandler handler)
        {
            lock (this)
            {
                if (this.m_ConnectionPoint == null)
                {
                    Init();
                }
                __xnDialogs_SinkHelper helper = new __xnDialogs_SinkHelper();
                Int32 cookie = 0;
                this.m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                helper.m_InitDialogDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
        }
         
        public void remove_InitDialog(__xnDialogs_InitDialogEventHandler handler)
        {
            lock (this)
            {
                if (this.m_aEventSinkHelpers != null) {
                    Int32 count = this.m_aEventSinkHelpers.Count;
                    Int32 index = 0;
                    if (0 < count) {
                        do  {
                            __xnDialogs_SinkHelper helper = (__xnDialogs_SinkHelper)this.m_aEventSinkHelpers[index];
                            if ((helper.m_InitDialogDelegate != null) && helper.m_InitDialogDelegate.Equals(handler)) {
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
        public void add_FileChange(__xnDialogs_FileChangeEventHandler handler)
        {
            lock (this)
            {
                if (this.m_ConnectionPoint == null)
                {
                    Init();
                }
                __xnDialogs_SinkHelper helper = new __xnDialogs_SinkHelper();
                Int32 cookie = 0;
                this.m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                helper.m_FileChangeDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
        }
         
        public void remove_FileChange(__xnDialogs_FileChangeEventHandler handler)
        {
            lock (this)
            {
                if (this.m_aEventSinkHelpers != null) {
                    Int32 count = this.m_aEventSinkHelpers.Count;
                    Int32 index = 0;
                    if (0 < count) {
                        do  {
                            __xnDialogs_SinkHelper helper = (__xnDialogs_SinkHelper)this.m_aEventSinkHelpers[index];
                            if ((helper.m_FileChangeDelegate != null) && helper.m_FileChangeDelegate.Equals(handler)) {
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
        public void add_FolderChange(__xnDialogs_FolderChangeEventHandler handler)
        {
            lock (this)
            {
                if (this.m_ConnectionPoint == null)
                {
                    Init();
                }
                __xnDialogs_SinkHelper helper = new __xnDialogs_SinkHelper();
                Int32 cookie = 0;
                this.m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                helper.m_FolderChangeDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
        }
         
        public void remove_FolderChange(__xnDialogs_FolderChangeEventHandler handler)
        {
            lock (this)
            {
                if (this.m_aEventSinkHelpers != null) {
                    Int32 count = this.m_aEventSinkHelpers.Count;
                    Int32 index = 0;
                    if (0 < count) {
                        do  {
                            __xnDialogs_SinkHelper helper = (__xnDialogs_SinkHelper)this.m_aEventSinkHelpers[index];
                            if ((helper.m_FolderChangeDelegate != null) && helper.m_FolderChangeDelegate.Equals(handler)) {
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
        public void add_DialogOK(__xnDialogs_DialogOKEventHandler handler)
        {
            lock (this)
            {
                if (this.m_ConnectionPoint == null)
                {
                    Init();
                }
                __xnDialogs_SinkHelper helper = new __xnDialogs_SinkHelper();
                Int32 cookie = 0;
                this.m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                helper.m_DialogOKDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
        }
         
        public void remove_DialogOK(__xnDialogs_DialogOKEventHandler handler)
        {
            lock (this)
            {
                if (this.m_aEventSinkHelpers != null) {
                    Int32 count = this.m_aEventSinkHelpers.Count;
                    Int32 index = 0;
                    if (0 < count) {
                        do  {
                            __xnDialogs_SinkHelper helper = (__xnDialogs_SinkHelper)this.m_aEventSinkHelpers[index];
                            if ((helper.m_DialogOKDelegate != null) && helper.m_DialogOKDelegate.Equals(handler)) {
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
        public void add_TypeChange(__xnDialogs_TypeChangeEventHandler handler)
        {
            lock (this)
            {
                if (this.m_ConnectionPoint == null)
                {
                    Init();
                }
                __xnDialogs_SinkHelper helper = new __xnDialogs_SinkHelper();
                Int32 cookie = 0;
                this.m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                helper.m_TypeChangeDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
        }
         
        public void remove_TypeChange(__xnDialogs_TypeChangeEventHandler handler)
        {
            lock (this)
            {
                if (this.m_aEventSinkHelpers != null) {
                    Int32 count = this.m_aEventSinkHelpers.Count;
                    Int32 index = 0;
                    if (0 < count) {
                        do  {
                            __xnDialogs_SinkHelper helper = (__xnDialogs_SinkHelper)this.m_aEventSinkHelpers[index];
                            if ((helper.m_TypeChangeDelegate != null) && helper.m_TypeChangeDelegate.Equals(handler)) {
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
        public void add_DialogClose(__xnDialogs_DialogCloseEventHandler handler)
        {
            lock (this)
            {
                if (this.m_ConnectionPoint == null)
                {
                    Init();
                }
                __xnDialogs_SinkHelper helper = new __xnDialogs_SinkHelper();
                Int32 cookie = 0;
                this.m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                helper.m_DialogCloseDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
        }
         
        public void remove_DialogClose(__xnDialogs_DialogCloseEventHandler handler)
        {
            lock (this)
            {
                if (this.m_aEventSinkHelpers != null) {
                    Int32 count = this.m_aEventSinkHelpers.Count;
                    Int32 index = 0;
                    if (0 < count) {
                        do  {
                            __xnDialogs_SinkHelper helper = (__xnDialogs_SinkHelper)this.m_aEventSinkHelpers[index];
                            if ((helper.m_DialogCloseDelegate != null) && helper.m_DialogCloseDelegate.Equals(handler)) {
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


        #region __xnDialogs_EventProvider Members
        public __xnDialogs_EventProvider(Object pContainer)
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
