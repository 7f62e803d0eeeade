/*
 * Exposes a COM object to .NET whose frame position and size are read and written as four 16-bit
 * values. GetFrameCoord and SetFrameCoord pass them in the same order.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace RalriLia
{
    [global::System.Runtime.InteropServices.CoClass(typeof(TDDimANoteClass))]
    [global::System.Runtime.InteropServices.Guid("5C76DF4B-F73E-4DEA-85A4-98855E2FF0A8")]
    public interface TDDimANote : ITDDimANote
    {
    }

    [ComImport]
    [Guid("5C76DF4C-F73E-4DEA-85A4-98855E2FF0A8")]
    [ClassInterface(ClassInterfaceType.None)]
    public class TDDimANoteClass : ITDDimANote, TDDimANote
    {
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(7)]
        public virtual extern void GetFrameCoord(out short xPos, out short yPos, out short xSize, out short ySize);

        /// <summary>
        /// Each value is a short, so only -32768 to 32767 can be passed; callers holding int values
        /// must narrow them first.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(8)]
        public virtual extern void SetFrameCoord([In] short xPos, [In] short yPos, [In] short xSize, [In] short ySize);
    }
}
