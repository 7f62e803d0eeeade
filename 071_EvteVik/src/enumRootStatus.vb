' Lists the outcomes of checking a search root: missing, present, timed out.
Imports System.ComponentModel

Public Enum enumRootStatus
    <Description("RootNotExists")> NotExists = 0
    <Description("RootExists")> Exists = 1
    <Description("RootTimeout")> Timeout = 2
End Enum
