' Stand-in for the DCAMCUT add-in of SOLIDWORKS (COM type dcamcut.Cdcamcut_addin), which the programs get from a running
' SOLIDWORKS by the add-in's class id in the registry. The SOLIDWORKS stand-in loads no add-in: the members are declared only.
Namespace dcamcut

  Public Interface Cdcamcut_addin
    Sub add_file_to_open(FileName As String)
    Sub ignore_document_events(Ignore As Boolean)
    Sub ignore_idle_event(Ignore As Boolean)
    Sub NEW_ON_MODEL_callback()
  End Interface

End Namespace
