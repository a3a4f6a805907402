/*
 * Declares, as an embedded COM type identifier, the delegate for the browser's BeforeNavigate2
 * event, matching BHO's _webBrowser_BeforeNavigate2 handler; Cancel is in/out so a handler can
 * stop the navigation.
 */
using System;
using System.Runtime.InteropServices;
// ReSharper disable FieldCanBeMadeReadOnly.Global
// ReSharper disable once CheckNamespace
namespace SHDocVw
{
    [TypeIdentifier("eab22ac0-30c1-11cf-a7eb-0000c05bae0b", "SHDocVw.DWebBrowserEvents2_BeforeNavigate2EventHandler")]
    public delegate void DWebBrowserEvents2_BeforeNavigate2EventHandler([In][MarshalAs(UnmanagedType.IDispatch)] object pDisp, [In][MarshalAs(UnmanagedType.Struct)] ref object URL, [In][MarshalAs(UnmanagedType.Struct)] ref object Flags, [In][MarshalAs(UnmanagedType.Struct)] ref object TargetFrameName, [In][MarshalAs(UnmanagedType.Struct)] ref object PostData, [In][MarshalAs(UnmanagedType.Struct)] ref object Headers, [In][Out] ref bool Cancel);
}
