/*
 * Result bits that can be OR-ed together. VMOk is 0, so it means no bit is set, and collisions
 * plus contacts give 3.
 */
namespace JALBETRA.hyperMILL.API
{
    public enum VirtualMachineRetFlags
    {
        VMOk = 0,
        VMFoundCollisions = 1,
        VMFoundContacts = 2,
        VMFoundGouges = 4,
        VMCCFailed = 8,
        VMNoMachineSelected = 0x10,
        VMNoPPCallResultFile = 0x20,
        VMPPRunFailed = 0x40,
        VMCouldNotWriteNCList = 0x80,
        VMCouldNotStartSimulation = 0x100,
        VMFoundLimitViolations = 0x200,
        VMMachineFileNotFound = 0x400
    }
}
