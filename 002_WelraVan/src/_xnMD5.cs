/*
 * Declares a one-method COM interface returning a BSTR for a string passed by reference.
 */
using System;
using System.Runtime.InteropServices;

namespace WelraVan
{
#region Interface

[ComImport]
[Guid("008299F4-6347-4558-94B8-644397C89DFE")]
[TypeLibType((short)4304)]
public interface _xnMD5
{
	/// <summary>
	/// sValue is In and Out, so the callee may replace it.
	/// </summary>
	[DispId(1610809360)]
	[return: MarshalAs(UnmanagedType.BStr)]
	string xnMD5(
		[In,Out,MarshalAs(UnmanagedType.BStr)] ref string sValue);
}
#endregion

}
