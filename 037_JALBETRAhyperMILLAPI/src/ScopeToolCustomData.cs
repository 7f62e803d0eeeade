/*
 * Tool custom-data scopes as plain values 0 to 7, not bit flags; kToolCustomDataScopeUnknown is 0
 * and so the default.
 */
namespace JALBETRA.hyperMILL.API
{
    public enum ScopeToolCustomData
    {
        kToolCustomDataScopeUnknown = 0,
        kToolCustomDataScopeNCTool = 1,
        kToolCustomDataScopeTool = 2,
        kToolCustomDataScopeHolder = 3,
        kToolCustomDataScopeToolHolder = 4,
        kToolCustomDataScopeInsert = 5,
        kToolCustomDataScopeExtension = 6,
        kToolCustomDataScopeMaterial = 7
    }
}
