/*
 * Job states numbered from 1, so default(JobStatus), which is zero, names no member.
 */
using System;
using System.Runtime.InteropServices;

namespace JALBETRA.hyperMILL.API
{
    [Guid("A3DEDC3E-1A5F-461E-A3D3-1F5957CD17B7")]
    public enum JobStatus
    {
        kJobOk = 1,
        kJobHasErrors,
        kJobHasWarnings
    }
}
