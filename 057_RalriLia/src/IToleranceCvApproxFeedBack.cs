/*
 * Declares a dual COM interface with two read-only properties: whether a maximum pole number was
 * reached, and a tolerance value as a double. Each getter carries the same DispId as its property.
 */
namespace RalriLia;

using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

[TypeLibType(4160)]
[Guid("A71C4660-03EA-11D8-8149-0050BAEEF105")]
[ComImport()]
public interface IToleranceCvApproxFeedBack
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
