' Stand-in for Autodesk Inventor's Apprentice Server, the COM class (ProgId "Inventor.ApprenticeServer") that the
' Inventor view pane (014) asks for Inventor's install folder before it loads Inventor's viewer control. Mono's
' CreateObject finds it by its ProgId beside the program. It counts as installed in a folder "Inventor" beside
' the program, which holds no viewer control.
Imports System.IO
Imports System.Runtime.InteropServices

<ProgId("Inventor.ApprenticeServer")>
Public Class ApprenticeServerComponent

  Public ReadOnly Property InstallPath As String
    Get
      Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Inventor")
    End Get
  End Property

End Class
