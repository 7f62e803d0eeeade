''' <summary>
''' Holds enumDataStatus, a status with three values: none, ready, error.
''' </summary>
Public Class clsGlobalPlugin
  Public Sub New()
  End Sub
#Region "enumDataStatus"
  Public Enum enumDataStatus
    edsNone
    edsReady
    edsError
  End Enum
#End Region

End Class
