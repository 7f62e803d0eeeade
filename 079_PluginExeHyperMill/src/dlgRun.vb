''' <summary>
''' The run dialog: hyperMILL serves the same API as hyperCAD-S, so this is the dialog of 078 (PluginExeHyperCadS),
''' working with this program's settings (hm* keys of PluginExeHyperMill.xml) and resources.
''' </summary>
Public Class dlgRun
  Inherits PluginExeHyperCadS.dlgRun

  Public Sub New()
    PluginExeHyperCadS.clsGlobal.StA = clsGlobal.StA
    PluginExeHyperCadS.clsGlobal.StU = clsGlobal.StU
    PluginExeHyperCadS.clsGlobal.StACam = clsGlobal.StACam
    PluginExeHyperCadS.clsGlobal.Rm = clsGlobal.Rm
    PluginExeHyperCadS.clsGlobal.RmI = clsGlobal.Rm
    PluginExeHyperCadS.clsGlobal.LayoutSave = clsGlobal.LayoutSave
  End Sub

End Class
