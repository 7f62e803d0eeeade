/*
 * Custom-data types 0 to 2; kToolCustomDataTypeUnknown is the default.
 */
namespace JALBETRA.hyperMILL.API
{
    public enum TypeToolCustomData
    {
        kToolCustomDataTypeUnknown = 0,
        kToolCustomDataTypeUser = 1,
        kToolCustomDataTypeCfg = 2
    }
}
