/*
 * Declares the standard COM IObjectWithSite interface under its well-known IID, through which the
 * browser gives a helper object its site.
 */
using System;
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;

// ReSharper disable once CheckNamespace
namespace CalmeMex.Desktop.BHO
{
    [ComVisible(true), Guid("FC4801A3-2BA9-11CF-A229-00AA003D7352"),
     InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface  IObjectWithSite
    {
        /// <summary>
        /// PreserveSig returns the HRESULT as an int rather than throwing.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.PreserveSig)]
        [return: MarshalAs(UnmanagedType.I4)]
        int SetSite([In, MarshalAs(UnmanagedType.IUnknown)] object site);

        [MethodImplAttribute(MethodImplOptions.PreserveSig)]
        [return: MarshalAs(UnmanagedType.I4)]
        int GetSite(ref Guid guid, out IntPtr ppvSite);
    }
}
