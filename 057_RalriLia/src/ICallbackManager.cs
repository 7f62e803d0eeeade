/*
 * Declares a COM interface with one call, InvokeGcbCallback, which takes three enum selectors, a
 * VARIANT id and an input int; pName and Flags are in/out, so the callee can rewrite both.
 */
namespace RalriLia
{
    using System;
    using System.Runtime.InteropServices;
    using System.Runtime.CompilerServices;

    [ComImport, Guid("DADA782C-460E-4406-A7D5-CE673B3C0665"), TypeLibType(4176)]
    public interface ICallbackManager
    {
        [DispId(1), MethodImpl(MethodImplOptions.InternalCall)]
        int InvokeGcbCallback([In] TD_GCBCALLBACK_TYPE eCallbackType, [In] TD_GCBCALLBACK_EXEC_MODE eCallbackMode, [In] TD_GCBCALLBACK_OP_TYPE eCallbackOp, [MarshalAs(UnmanagedType.BStr), In, Out] ref string pName, [In, MarshalAs(UnmanagedType.Struct)] object vId, [In] int vErrIn, [In, Out] ref int Flags);
    }
}
