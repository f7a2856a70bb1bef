using System;
using System.Runtime.InteropServices;

namespace WelraVan
{
    [Guid("595A178B-956d-4125-AAF0-C269C5121398")]
    public enum EncDecFormat
    {
        edfBase64 = 0,
        edfHex = 1,
        edfHexAscii = 2,
        edfHexAddr = 3,
        edfHexAsciiAddr = 4,
        edfHexRaw = 5
    }
}
