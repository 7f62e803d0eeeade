/*
 * Declares a COM interface holding a flag and two arrays, each array read and replaced through
 * get_/set_ methods that share one DispId.
 */
namespace RalriLia
{
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, TypeLibType(0x1050), Guid("702ABACF-92BF-4FCD-8E23-493DBC510834")]
    public interface IAdvCvApproxDataEx
    {
        [DispId(1)]
        bool UseWeights { [MethodImpl(MethodImplOptions.InternalCall)] get; [MethodImpl(MethodImplOptions.InternalCall)] [param: In] set; }
        [DispId(2)]
        System.Array get_WeightFactors();
        /// <summary>
        /// Marked [In], so the array is marshalled toward the server only and changes the callee
        /// makes to it are not copied back.
        /// </summary>
        [DispId(2)]
        void set_WeightFactors([In] ref System.Array pVal);
        [DispId(3)]
        System.Array get_WeightedTolerances();
        [DispId(3)]
        void set_WeightedTolerances([In] ref System.Array pVal);
    }
}
