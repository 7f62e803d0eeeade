namespace RalriLia
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using RalriLia;

    /// <summary>
    /// Class CappingHelperClass.
    /// </summary>
    /// <seealso cref="RalriLia.ICappingHelper" />
    /// <seealso cref="RalriLia.CappingHelper" />
    [ClassInterface((short) 0), Guid("afe8e560-b12b-11d7-80f9-0050baeef105")]
    [ComImport]
    public class CappingHelperClass : ICappingHelper, CappingHelper
    {
        /// <summary>
        /// Adds the group data.
        /// </summary>
        /// <param name="gtype">The gtype.</param>
        /// <param name="index">The index.</param>
        /// <param name="pVal">The p value.</param>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(8)]
        public virtual extern void AddGroupData([In] TD_CAPPING_GROUP_TYPE gtype, out int index, [MarshalAs(UnmanagedType.IDispatch)] out object pVal);
        
        /// <summary>
        /// Removes the group data.
        /// </summary>
        /// <param name="gtype">The gtype.</param>
        /// <param name="index">The index.</param>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(9)]
        public virtual extern void RemoveGroupData([In] TD_CAPPING_GROUP_TYPE gtype, [In] int index);
        
        /// <summary>
        /// Possibles the options.
        /// </summary>
        /// <param name="group">The group.</param>
        /// <param name="defaultOption">The default option.</param>
        /// <param name="pVal">The p value.</param>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(10)]
        public virtual extern void PossibleOptions([MarshalAs(UnmanagedType.IDispatch), In] object group, out CAPPING_OPTION defaultOption, out Array pVal);
        
        /// <summary>
        /// Possibles the bulge.
        /// </summary>
        /// <returns>System.Array.</returns>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(11)]
        public virtual extern Array PossibleBulge();
    }
}
