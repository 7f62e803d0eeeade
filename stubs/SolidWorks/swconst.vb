' Stand-in for the constants of the SOLIDWORKS API (the swconst enums, namespace SldWorks as the parts name it) that
' the parts pass to the late-bound SOLIDWORKS application (ProgId SldWorks.Application) and its document manager.
' The CAD system itself is not rebuilt.
Namespace SldWorks

  Public Enum swDocumentTypes_e
    swDocPART = 1
    swDocASSEMBLY = 2
    swDocDRAWING = 3
  End Enum

  Public Enum swOpenDocOptions_e
    swOpenDocOptions_Silent = 1
  End Enum

  Public Enum swSaveAsOptions_e
    swSaveAsOptions_Silent = 1
    swSaveAsOptions_SaveReferenced = 4
  End Enum

  ''' <summary>The parts set a frame state of 2 (minimized) back to 1.</summary>
  Public Enum swWindowState_e
    swWindowRestored = 1
  End Enum

End Namespace
