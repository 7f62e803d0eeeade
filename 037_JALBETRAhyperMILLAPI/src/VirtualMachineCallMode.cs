/*
 * Two call modes with the values 1 and 2, so zero names no member.
 */
namespace JALBETRA.hyperMILL.API
{
    public enum VirtualMachineCallMode
    {
        VMCollisionCheck = 1,
        VMStartSimulation = 2
    }
}
