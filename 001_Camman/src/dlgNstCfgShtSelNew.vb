''' <summary>
''' Sheet selection for a new nesting configuration (frmNstCfg, TooldlgNstCfgShtSelNew): the sheet
''' selection dialog dlgNstCfgShtSel under its own name, so its layout is kept apart.
''' </summary>
Public Class dlgNstCfgShtSelNew
  Inherits dlgNstCfgShtSel

  Public Sub New()
    MyBase.New()
    Me.Name = "dlgNstCfgShtSelNew"
  End Sub
End Class
