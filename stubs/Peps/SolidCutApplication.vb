' Stand-in for the COM server of the PEPS 3D View (ProgId "SolidCut.SolidCutApplication", served by solidcuta.exe)
' that the PEPS view pane (010) starts and embeds. Mono's CreateObject finds it by its ProgId beside the program;
' "solidcuta.exe /regserver" registers this program where the pane looks for the installed viewer (the LocalServer32
' key of the viewer's class). It takes the working environment and the commands, answers the ready query, and
' its view stays blank.
Imports System.Runtime.InteropServices
Imports Microsoft.Win32

<ProgId("SolidCut.SolidCutApplication")>
Public Class SolidCutApplication

  Private _Ready As Boolean

  ''' <summary>Registers this program as the viewer's server (solidcuta.exe /regserver).</summary>
  Public Shared Sub Register()
    Using key As RegistryKey = Registry.ClassesRoot.CreateSubKey("CLSID\{EA326F2C-ADE6-4C11-95BE-12CAC331BC4D}\LocalServer32")
      key.SetValue("", Reflection.Assembly.GetExecutingAssembly.Location)
    End Using
  End Sub

  ''' <summary>Takes the working environment (-d, -s, -v window, -c country); the viewer is ready from then on.</summary>
  Public Sub SetPepsWorkingEnv(ByVal env As String, ByVal dir As String)
    _Ready = True
  End Sub

  ''' <summary>The command interface: the application itself.</summary>
  Public ReadOnly Property IGeneral As Object
    Get
      Return Me
    End Get
  End Property

  ''' <summary>Variable 1 is 1 while the viewer is ready, else 0.</summary>
  Public Function QueryVariable(ByVal index As Integer) As Integer
    Return If(index = 1 AndAlso _Ready, 1, 0)
  End Function

  Public Sub CommandExec(ByVal command As String)
  End Sub

  Public Sub MacroExec(ByVal macro As String, ByVal args As String)
  End Sub

  Public Sub ResizeViewer(ByVal handle As Integer)
  End Sub

  Public Sub [Exit]()
    _Ready = False
  End Sub

End Class
