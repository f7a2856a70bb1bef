using System;
using System.Runtime.InteropServices;

namespace WelraVan
{
    [Guid("D77830D1-0B09-4D22-BC77-0118121FBE08")]
    public enum EncodeFolding
    {
        efCrLf = 0,
        efLf = 1,
        efNoFolding = 2
    }
}
