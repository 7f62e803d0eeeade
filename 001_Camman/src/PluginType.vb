''' <summary>Show bits of a plug-in row in Plugins.xml/Addins.xml: where the plug-in is listed.</summary>
Public Enum PluginType
  NcData = 1
  NcDataPreview = 2
End Enum
