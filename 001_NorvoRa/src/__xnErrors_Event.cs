namespace NorvoRa {
    using System;
    using System.Runtime.InteropServices;
    [ComImportAttribute()]
    [GuidAttribute("84102F8A-9F8F-42DA-9494-64A8B9059DA3")]
    [CoClassAttribute(typeof(xnErrorsClass))]
    public interface xnErrors : _xnErrors, __xnErrors_Event {
    }

    [ComEventInterfaceAttribute(typeof(__xnErrors), typeof(__xnErrors_EventProvider))]
    [ComVisibleAttribute(false)]
    [TypeLibTypeAttribute(TypeLibTypeFlags.FHidden)]
    public interface __xnErrors_Event {
        event __xnErrors_OnErrorEventHandler OnError;
    }

    internal sealed partial class __xnErrors_EventProvider {
        event __xnErrors_OnErrorEventHandler __xnErrors_Event.OnError {
            add { this.add_OnError(value); }
            remove { this.remove_OnError(value); }
        }

        // Called by Dispose as the finalizer would be: unadvises every sink and releases the
        // connection point, letting nothing escape.
        private void Finalize() {
            System.Threading.Monitor.Enter(this);
            try {
                if ((this.m_ConnectionPoint != null)) {
                    foreach (__xnErrors_SinkHelper sinkHelper in this.m_aEventSinkHelpers) {
                        this.m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                    }
                    Marshal.ReleaseComObject(this.m_ConnectionPoint);
                }
            }
            catch (System.Exception) {
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
    }
}
