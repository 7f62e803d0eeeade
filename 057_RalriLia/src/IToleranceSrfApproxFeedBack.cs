/*
 * Declares a dual COM interface with the same two read-only members as IToleranceCvApproxFeedBack.
 * Its GUID is distinct, so a cast between the two types performs a separate QueryInterface and can
 * fail.
 */
namespace RalriLia;

using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

[TypeLibType(4160)]
[Guid("9BDD2CD4-821D-459E-BF45-1B340CD16A8C")]
[ComImport()]
public interface IToleranceSrfApproxFeedBack
{
    [DispId(1)]
    bool MaxPoleNumberReached
    {
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1)]
        get;
    }

    [DispId(2)]
    double AchievedTolerancePosition
    {
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(2)]
        get;
    }
}
