/*
 * Joblist states 1 to 3; an uninitialised field holds 0, which matches none of them.
 */
using System;
using System.Runtime.InteropServices;

namespace JALBETRA.hyperMILL.API
{
    [Guid("C6EB71B6-7549-41BA-82F8-BF9045D29C7D")]
    public enum JoblistStatus
    {
        kJoblistOk = 1,
        kJoblistHasErrors,
        kJoblistHasWarnings
    }
}
