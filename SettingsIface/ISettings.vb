''' <summary>
''' Settings object that a plug-in or program shows in its settings dialog and keeps in a
''' MelneNorSettings store.
''' </summary>
Public Interface ISettings
  Function HasChanges() As Boolean
  Sub LoadSettings()
  Sub SaveSettings()
End Interface
