' Stand-in for the CAD/CAM system PEPS (solidcuta.exe, also named pepscut.exe, pepsfab.exe, solidcut.exe), the
' program a machine's PepsCall starts: solidcuta.exe -d<system dir> -s<env file> -c<country> [-k <macro.kbf>] <job>.
' It opens the job handed over (a path, or a name in the working folder that Camman sets to the job folder, with the
' job extension of the environment's machine type), shows it
' and the macro lines of -k in a window titled "<job> - PEPS", and on closing ("Save and exit") saves the job file and ends.
' Under X11 the window names its process (_NET_WM_PID), as X11 programs do, so that Camman finds it as it finds PEPS.
' With /regserver it registers itself as the server of the PEPS 3D View (SolidCutApplication.vb).
Imports System.IO

Module Peps

  Private Declare Function XOpenDisplay Lib "libX11.so.6" (ByVal name As IntPtr) As IntPtr
  Private Declare Function XCloseDisplay Lib "libX11.so.6" (ByVal display As IntPtr) As Integer
  Private Declare Function XInternAtom Lib "libX11.so.6" (ByVal display As IntPtr, ByVal name As String, ByVal onlyIfExists As Boolean) As IntPtr
  Private Declare Function XQueryTree Lib "libX11.so.6" (ByVal display As IntPtr, ByVal w As IntPtr, ByRef root As IntPtr, ByRef parent As IntPtr, ByRef children As IntPtr, ByRef n As Integer) As Integer
  Private Declare Function XChangeProperty Lib "libX11.so.6" (ByVal display As IntPtr, ByVal w As IntPtr, ByVal prop As IntPtr, ByVal type As IntPtr, ByVal format As Integer, ByVal mode As Integer, ByRef data As IntPtr, ByVal n As Integer) As Integer
  Private Declare Function XFree Lib "libX11.so.6" (ByVal data As IntPtr) As Integer

  ''' <summary>Sets _NET_WM_PID (a CARDINAL) on the top-level window that holds the form's window.</summary>
  Private Sub SetWindowPid(ByVal frm As Form)
    If Environment.OSVersion.Platform <> PlatformID.Unix Then Return
    Try
      Dim display As IntPtr = XOpenDisplay(IntPtr.Zero)
      If display = IntPtr.Zero Then Return
      Dim root, parent, children As IntPtr
      Dim n As Integer
      XQueryTree(display, frm.Handle, root, parent, children, n)
      If children <> IntPtr.Zero Then XFree(children)
      XChangeProperty(display, parent, XInternAtom(display, "_NET_WM_PID", False), New IntPtr(6), 32, 0, New IntPtr(Process.GetCurrentProcess().Id), 1)
      XCloseDisplay(display)
    Catch ex As DllNotFoundException
    End Try
  End Sub

  Sub Main(ByVal args As String())
    If args.Length = 1 AndAlso args(0).Equals("/regserver", StringComparison.OrdinalIgnoreCase) Then
      SolidCutApplication.Register()
      Return
    End If
    Dim strJob As String = ""
    Dim strMacro As String = ""
    Dim strEnv As String = ""
    For i As Integer = 0 To args.Length - 1
      If args(i).Equals("-k", StringComparison.OrdinalIgnoreCase) AndAlso i + 1 < args.Length Then
        i += 1
        strMacro = args(i)
      ElseIf args(i).StartsWith("-s", StringComparison.OrdinalIgnoreCase) Then
        strEnv = args(i).Substring(2)
      ElseIf Not args(i).StartsWith("-") Then
        strJob = args(i)
      End If
    Next
    If strJob.Length = 0 Then Return
    strJob = Path.GetFullPath(strJob)
    ' A bare job name is the job of that name in the working folder. Its extension follows the machine type of the
    ' environment (the "-t=" line of the -s file) as Camman reads it when it imports a PEPS environment: MIL for
    ' milling and surface, TUR for turning, VDM for the others. A job that is not there yet is a new one.
    If Not File.Exists(strJob) Then
      Dim strType As String = ""
      If File.Exists(strEnv) Then
        For Each strLine As String In File.ReadAllLines(strEnv)
          If strLine.Trim.StartsWith("-t", StringComparison.OrdinalIgnoreCase) AndAlso strLine.Contains("=") Then
            strType = strLine.Split({"="c}, 2)(1).Trim.ToLower
            Exit For
          End If
        Next
      End If
      Select Case strType
        Case "milling", "surface" : strJob &= ".MIL"
        Case "turning" : strJob &= ".TUR"
        Case Else : strJob &= ".VDM"
      End Select
    End If

    Dim txt As New TextBox With {.Multiline = True, .ReadOnly = True, .Dock = DockStyle.Fill, .ScrollBars = ScrollBars.Both}
    txt.Text = "job: " & strJob & Environment.NewLine & "args: " & String.Join(" ", args) & Environment.NewLine
    If File.Exists(strJob) Then txt.AppendText(File.ReadAllText(strJob))
    If File.Exists(strMacro) Then txt.AppendText(Environment.NewLine & "macro:" & Environment.NewLine & File.ReadAllText(strMacro))
    Dim frm As New Form With {.Text = Path.GetFileNameWithoutExtension(strJob) & " - PEPS", .Width = 500, .Height = 300}
    Dim btn As New Button With {.Text = "Save and exit", .Dock = DockStyle.Bottom}
    AddHandler btn.Click, Sub() frm.Close()
    AddHandler frm.Shown, Sub() SetWindowPid(frm)
    frm.Controls.Add(txt)
    frm.Controls.Add(btn)
    Application.Run(frm)

    ' Saving the job on exit, as PEPS does when the user leaves it.
    Directory.CreateDirectory(Path.GetDirectoryName(strJob))
    File.AppendAllText(strJob, "; saved " & DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") & Environment.NewLine)
  End Sub

End Module
