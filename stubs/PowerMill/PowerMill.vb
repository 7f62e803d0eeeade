' Stand-in for the Autodesk PowerMILL API (Autodesk.ProductInterface.PowerMILL, Autodesk.FileSystem and the PowerMILL
' COM type), the CAM host that PluginExePowerMill opens projects in. No PowerMILL runs: an automation object holds an
' active project; a saved project is a folder that keeps the project parameters in PowerMILL.params.xml; the macro
' commands the callers send (PRINT PAR TERSE, EDIT PAR CREATE STRING, EDIT PAR) read and write those parameters.
Imports System.IO
Imports System.Text.RegularExpressions

Namespace Autodesk.FileSystem

  Public Class Directory
    Public ReadOnly Property Path As String

    Public Sub New(ByVal strPath As String)
      Path = strPath
    End Sub

    Public ReadOnly Property Exists As Boolean
      Get
        Return IO.Directory.Exists(Path)
      End Get
    End Property
  End Class

End Namespace

Namespace Autodesk.ProductInterface

  Public Enum InstanceReuse
    CreateNewInstance
    UseExistingInstance
  End Enum

End Namespace

Namespace PowerMILL

  ''' <summary>A PowerMILL session (the COM object): its active project.</summary>
  Public Class Application
    Public Property ActiveProject As New Autodesk.ProductInterface.PowerMILL.PMProject
  End Class

End Namespace

Namespace Autodesk.ProductInterface.PowerMILL

  Public Enum Modes
    Hidden
    Visible
  End Enum

  Public Class PMDNConnect
    Friend Shared ReadOnly Instances As New List(Of Object)

    ''' <summary>The sessions started in this process.</summary>
    Public Shared Function GetRunningInstances() As List(Of Object)
      Return New List(Of Object)(Instances)
    End Function
  End Class

  Public Class PMAutomation
    Private ReadOnly _App As Global.PowerMILL.Application

    Public Sub New(ByVal app As Object)
      _App = CType(app, Global.PowerMILL.Application)
    End Sub

    Public Sub New(ByVal reuse As InstanceReuse, ByVal mode As Modes)
      If reuse = InstanceReuse.UseExistingInstance AndAlso PMDNConnect.Instances.Count > 0 Then
        _App = CType(PMDNConnect.Instances(0), Global.PowerMILL.Application)
      Else
        _App = New Global.PowerMILL.Application
        PMDNConnect.Instances.Add(_App)
      End If
    End Sub

    Public ReadOnly Property ActiveProject As PMProject
      Get
        Return _App.ActiveProject
      End Get
    End Property

    Public ReadOnly Property MainWindowId As IntPtr
      Get
        Return IntPtr.Zero
      End Get
    End Property

    Public Function LoadProject(ByVal dir As Autodesk.FileSystem.Directory, ByVal bolReadOnly As Boolean) As PMProject
      _App.ActiveProject = New PMProject(dir)
      Return _App.ActiveProject
    End Function

    ''' <summary>Runs a macro command on the active project's parameters and returns PowerMILL's reply.</summary>
    Public Function ExecuteEx(ByVal strCmd As String) As String
      Dim m As Match = Regex.Match(strCmd, "^PRINT PAR TERSE '(?:project\.)?(.*)'$", RegexOptions.IgnoreCase)
      If m.Success Then
        Dim v As String = Nothing
        If ActiveProject.Parameters.TryGetValue(m.Groups(1).Value, v) Then Return v
        Return "#ERROR: parameter '" & m.Groups(1).Value & "' not found"
      End If
      m = Regex.Match(strCmd, "^EDIT PAR CREATE STRING '(?:project\.)?(.*)'$", RegexOptions.IgnoreCase)
      If m.Success Then Return ActiveProject.SetParameter(m.Groups(1).Value, "")
      m = Regex.Match(strCmd, "^EDIT PAR '(?:project\.)?(.*?)' '(.*)'$", RegexOptions.IgnoreCase)
      If m.Success Then
        If Not ActiveProject.Parameters.ContainsKey(m.Groups(1).Value) Then Return "#ERROR: parameter '" & m.Groups(1).Value & "' not found"
        Return ActiveProject.SetParameter(m.Groups(1).Value, m.Groups(2).Value)
      End If
      Return "#ERROR: unknown command"
    End Function
  End Class

  Public Class PMProject
    Private Const ParamsFile As String = "PowerMILL.params.xml"
    Public ReadOnly Property Parameters As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>The project's folder; Nothing while the project is not saved.</summary>
    Public Property Directory As Autodesk.FileSystem.Directory

    Public Sub New()
    End Sub

    Friend Sub New(ByVal dir As Autodesk.FileSystem.Directory)
      Directory = dir
      Dim strFile As String = Path.Combine(dir.Path, ParamsFile)
      If File.Exists(strFile) Then
        For Each el As XElement In XElement.Load(strFile).Elements("Parameter")
          Parameters(CStr(el.Attribute("Name"))) = el.Value
        Next
      End If
    End Sub

    Public Sub SaveAs(ByVal dir As Autodesk.FileSystem.Directory)
      Directory = dir
      Save()
    End Sub

    Friend Function SetParameter(ByVal strName As String, ByVal strValue As String) As String
      Parameters(strName) = strValue
      If Directory IsNot Nothing Then Save()
      Return ""
    End Function

    Private Sub Save()
      IO.Directory.CreateDirectory(Directory.Path)
      Call New XElement("Parameters", Parameters.Select(Function(p) New XElement("Parameter", New XAttribute("Name", p.Key), p.Value))).Save(Path.Combine(Directory.Path, ParamsFile))
    End Sub
  End Class

End Namespace
