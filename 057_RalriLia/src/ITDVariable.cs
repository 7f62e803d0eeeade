/*
 * Declares the COM interface for a variable object, with Assign and Deassign taking ISmartId
 * arguments and an array-valued value set property.
 */
namespace RalriLia
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, Guid("D3442096-C991-11D3-BDD6-00500400405B"), TypeLibType((short) 0x1040)]
    public interface ITDVariable : IObject
    {
        [DispId(3)]
        IObject Clone([In, MarshalAs(UnmanagedType.Interface)] Document pDoc);
        [SpecialName, DispId(5)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object get_SmartId([In] int trick = 0);
        [DispId(13)]
        void Assign([In, MarshalAs(UnmanagedType.Interface)] ISmartId pObj);
        [DispId(14)]
        void Deassign([In, MarshalAs(UnmanagedType.Interface)] ISmartId pVal);
        /// <summary>
        /// Getter and setter share DispId 0x18, so IDispatch callers see them as one property.
        /// </summary>
        [DispId(0x18), SpecialName]
        Array get_ValueSet();
        [DispId(0x18), SpecialName]
        void set_ValueSet([In] ref Array pVal);
    }
}
