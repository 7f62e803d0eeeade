/*
 * Variable types used by IUserVariables; kIncompatible sits apart at 255, and 0 names no member.
 */
using System;
using System.Runtime.InteropServices;

namespace JALBETRA.hyperMILL.API
{
    [Guid("16C72F5B-49EC-4C46-A715-96A1FF66A7AF")]
    public enum UserVariableType
    {
        kDouble = 1,
        kString,
        kIncompatible = 255
    }
}
