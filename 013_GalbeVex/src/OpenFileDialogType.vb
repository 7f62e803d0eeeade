''' <summary>
''' The file dialog a LocalizedFileNameEditorAttribute asks for; passed where the attribute takes its filter index.
''' </summary>
Public Enum OpenFileDialogType
  OpenFileDialog
End Enum
