using System;
using System.Runtime.InteropServices;

namespace WelraVan
{
    // The metric passed to _xnGuiXP.xnGetSystemMetrics; its values are the COM server's.
    public enum xn_eSystemMetrics
    {
    }
}
