/*
 * Declares the COM interface for named user variables. A variable is stored either as a double or
 * as a typed string value, each with a description, and can be looked up by key or by integer id,
 * counted and removed. Every method except IsValidVariableName returns a short status from the COM
 * server, and all looked-up data comes back through out parameters.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace JALBETRA.hyperMILL.API
{
    [ComImport, TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable), Guid("F811BE45-3C75-4469-859D-678F8382D413")]
    public interface IUserVariables
    {
        /// <summary>
        /// A key can be checked here before it is passed to SetDouble or SetVariable.
        /// </summary>
        [DispId(1), MethodImpl(MethodImplOptions.InternalCall)]
        bool IsValidVariableName([In, MarshalAs(UnmanagedType.BStr)] string key);

        [DispId(2)]
        int Count { [MethodImpl(MethodImplOptions.InternalCall), DispId(2)] get; }

        [DispId(3), MethodImpl(MethodImplOptions.InternalCall)]
        short SetDouble([In, MarshalAs(UnmanagedType.BStr)] string key, [In] double value, [In, MarshalAs(UnmanagedType.BStr)] string description);

        [DispId(4), MethodImpl(MethodImplOptions.InternalCall)]
        short Remove([In, MarshalAs(UnmanagedType.BStr)] string key);

        /// <summary>
        /// key and description are BSTR outputs that are converted to managed strings. value needs
        /// no marshalling attribute because double is blittable.
        /// </summary>
        [DispId(5), MethodImpl(MethodImplOptions.InternalCall)]
        short GetDoubleById([In] int id, [Out, MarshalAs(UnmanagedType.BStr)] out string key, out double value, [Out, MarshalAs(UnmanagedType.BStr)] out string description);

        [DispId(6), MethodImpl(MethodImplOptions.InternalCall)]
        short GetDoubleByKey([In, MarshalAs(UnmanagedType.BStr)] string key, out double value, [Out, MarshalAs(UnmanagedType.BStr)] out string description);

        /// <summary>
        /// Type crosses as the integer value of UserVariableType, while value always travels as a
        /// string, whatever Type says.
        /// </summary>
        [DispId(7), MethodImpl(MethodImplOptions.InternalCall)]
        short SetVariable([In, MarshalAs(UnmanagedType.BStr)] string key, [In, ComAliasName("JALBETRA.hyperMILL.API.UserVariableType")] UserVariableType Type, [In, MarshalAs(UnmanagedType.BStr)] string value, [In, MarshalAs(UnmanagedType.BStr)] string description);

        [DispId(8), MethodImpl(MethodImplOptions.InternalCall)]
        short GetVariableById([In] int id, [ComAliasName("JALBETRA.hyperMILL.API.UserVariableType")] out UserVariableType Type, [Out, MarshalAs(UnmanagedType.BStr)] out string key, [Out, MarshalAs(UnmanagedType.BStr)] out string value, [Out, MarshalAs(UnmanagedType.BStr)] out string description);

        [DispId(9), MethodImpl(MethodImplOptions.InternalCall)]
        short GetVariableByKey([In, MarshalAs(UnmanagedType.BStr)] string key, [ComAliasName("JALBETRA.hyperMILL.API.UserVariableType")] out UserVariableType Type, [Out, MarshalAs(UnmanagedType.BStr)] out string value, [Out, MarshalAs(UnmanagedType.BStr)] out string description);
    }
}
