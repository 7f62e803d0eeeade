''' <summary>
''' Defines a three-value status enum: none, ready or error.
''' </summary>
Public Class clsGlobalPlugin
  Public Enum enumDataStatus
    edsNone
    edsReady
    edsError
  End Enum


End Class
