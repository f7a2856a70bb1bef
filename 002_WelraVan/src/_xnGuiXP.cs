/*
 * Declares a COM interface whose members the runtime reaches on an unmanaged object through the
 * fixed DispId values, for GUI work such as gradient drawing, tab preparation, theme application,
 * system metrics and window locking. Device-context, window and colour values cross as 32-bit
 * ints, strings as BSTRs, and forms or controls as IDispatch references.
 */
using System;
using System.Runtime.InteropServices;


namespace WelraVan
{
/// <summary>
/// System-Wide GUI methods
///</summary>

#region Interface

[ComImport]
[TypeLibType((short)4304)]
[Guid("BD8FD440-344D-4609-85F6-39727E78C4DA")]
public interface _xnGuiXP
{
	[DispId(1610809344)]
	[return: MarshalAs(UnmanagedType.BStr)]
	string xnWhoCreatedMe();
	[DispId(1610809345)]
	bool xnXPInterfaceActive();
	[DispId(1610809346)]
	bool xnInitCommonControls();
	/// <summary>
	/// bVertical defaults to false when the caller omits it.
	/// </summary>
	[DispId(1610809347)]
	void xnDrawGradient(
		[In] int hDC,
		[In] int lLeft,
		[In] int lTop,
		[In] int lRight,
		[In] int lBottom,
		[In] int lEndColour,
		[In] int lStartColour,
		[In] bool bVertical = false);
	[DispId(1610809348)]
	void xnMakeTransparentControl([In,Out,MarshalAs(UnmanagedType.IDispatch)] ref object fControls);
	[DispId(1610809349)]
	void xnPreparaTabs(
		[In,Out,MarshalAs(UnmanagedType.IDispatch)] ref object objForm,
		[In] int lBckColor = -1,
		[In] bool bResize = false);
	[DispId(1610809350)]
	void xnPreparaTabsDeprecated(
		[In,Out,MarshalAs(UnmanagedType.IDispatch)] ref object objForm,
		[In] int lBckColor = -1,
		[In] bool bResize = false);
	[DispId(1610809351)]
	void xnApplyXpTheme(
		[In,Out,MarshalAs(UnmanagedType.IDispatch)] ref object obj,
		[In,MarshalAs(UnmanagedType.BStr)] string sClassTheme,
		[In] int lPart);
	
	[DispId(1610809352)]
	int xnGetFontsDPI();
	[DispId(1610809353)]
	double xnGetAspectRatio();
	[DispId(1610809354)]
	int xnGetSystemMetrics(
		[In] xn_eSystemMetrics iMetric);
	/// <summary>
	/// dLeft and dTop are read by the callee and overwritten with its results.
	/// </summary>
	[DispId(1610809355)]
	void xnGetAbsolutePosition(
		[In,MarshalAs(UnmanagedType.IDispatch)] object objControl,
		[In,Out] ref double dLeft,
		[In,Out] ref double dTop);
	
	[DispId(1610809356)]
	void xnLockWindow([In] int hWnd);
	/// <summary>
	/// Takes no window handle, unlike xnLockWindow.
	/// </summary>
	[DispId(1610809357)]
	void xnUnlockWindow();
	
}
#endregion

}
