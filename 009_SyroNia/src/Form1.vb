' Takes a screenshot of the whole virtual desktop after a set delay, shows it in a second dialog,
' and saves the image that dialog returns to a file. Form1_Load reads the command line into the
' fields: output file, delay, window to activate, versioning flag, and pixel and quality values.
' If there are no arguments, it shows a usage text and closes instead. Timer1 is started either by
' Button1 or, when /at is given, automatically in Shown. Its Tick captures the screen, shows Form2
' modally and puts Form2.Image into PictureBox1. Run then writes that picture through
' ImageHandler.Save.
Imports System.Drawing
Imports System.IO
Imports System.Windows.Forms
Imports MelneNor

Public Class Form1

  ''' <summary>
  ''' Holds the raw command line; an empty value is what triggers the usage text in Form1_Load.
  ''' </summary>
  Private _Command As String = String.Empty
  Private _fn As String = ""
  Private _ti As Integer = 1
  Private _at As String = ""
  ''' <summary>
  ''' Set only by the presence of /v; any value after it is ignored.
  ''' </summary>
  Private _v As Boolean = False
  ''' <summary>
  ''' Zero means no value was given; Form1_Load turns out-of-range input into 0, and both values go
  ''' unchanged to ImageHandler.Save.
  ''' </summary>
  Private _p As Integer = 0
  Private _q As Integer = 0

  Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
    Try
      ' Konversion von SEC zu MSEC wg. Timer...Intervall
      Timer1.Interval = CInt(NumericUpDown1.Value * 1000)
      Timer1.Start()

    Catch ex As Exception
      MsgBox(ex.ToString)
    End Try
  End Sub

  Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
    Try
      _Command = Command()
      If _Command.Length = 0 Then
        Dim sb As New System.Text.StringBuilder
        sb.AppendLine("/fn <Output file>")
        sb.AppendLine("/ti <Waiting period (1 - 10) >")
        sb.AppendLine("/at <Application Title To be activated>")
        sb.AppendLine("/v <File versioning>")
        sb.AppendLine("/p <Maximum pixel (> 0)>")
        sb.AppendLine("/q <picture quality (1 - 100)>")
        sb.AppendLine()
        sb.AppendLine("/fn C:\temp\Test.bmp /ti 1 /at CAMMAN")
        sb.AppendLine("/fn C:\temp\Test.bmp /ti 1 /at CAMMAN /v")
        sb.AppendLine("/fn C:\temp\Test.bmp /ti 1 /at CAMMAN /v /p 1000")
        sb.AppendLine("/fn C:\temp\Test.bmp /ti 1 /at CAMMAN /v /p 1000 /q 50")
        ' Exit Sub after Close keeps the parsing below from running in the usage case.
        MyMsgBox.Show(sb.ToString, MsgBoxStyle.OkOnly + MsgBoxStyle.Information + MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName & " Parameters:")
        MyBase.Close()
        Exit Sub
      End If

      Dim cmdArgs As Dictionary(Of String, String) = MelneNor.Common.GetCommandLineArgs(_Command)
      If cmdArgs.ContainsKey("fn") Then
        _fn = cmdArgs.Item("fn")
        Me.Text = Me.Text & " - " & "[" & _fn & "]"
      End If
      If cmdArgs.ContainsKey("ti") Then
        ' Val reads only a leading number, so "5s" gives 5 and "abc" gives 0, which the range
        ' check below turns into 3.
        _ti = CInt(Val(cmdArgs.Item("ti")))
      End If
      If cmdArgs.ContainsKey("at") Then
        _at = cmdArgs.Item("at")
      End If
      If cmdArgs.ContainsKey("p") Then
        _p = CInt(Val(cmdArgs.Item("p")))
      End If
      If cmdArgs.ContainsKey("q") Then
        _q = CInt(Val(cmdArgs.Item("q")))
      End If
      If cmdArgs.ContainsKey("v") Then
        _v = True
      End If

      ' Keeps the delay in 1..10; for example /ti 0 or /ti 20 both become 3.
      If Not (0 < _ti And _ti <= 10) Then _ti = 3
      NumericUpDown1.Value = _ti

      If 0 >= _p Then _p = 0
      ' Quality outside 1..100, e.g. /q 150, becomes 0.
      If Not (0 < _q And _q <= 100) Then _q = 0

      ' No tick may fire before Shown or Button1 starts the timer.
      Me.Timer1.Stop()


    Catch ex As Exception
      MsgBox(ex.ToString)
    End Try
  End Sub

  Private Sub Form1_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
    Try

      ' Without /at the capture waits for the user; with /at it starts at once after the delay.
      If _at.Length = 0 Then
        Label3.Visible = True
        Label3.Text = "Weiter mit Return oder Schaltfläche 'wählen'."
      Else
        ' Konversion von SEC zu MSEC wg. Timer...Intervall
        Timer1.Interval = CInt(NumericUpDown1.Value * 1000)
        Timer1.Start()

        Label3.Visible = True
        Label3.Text = "Bitte Task aktivieren und " & NumericUpDown1.Value.ToString & "s warten!"

      End If


    Catch ex As Exception
      MsgBox(ex.ToString)
    End Try
  End Sub

  Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
    Try
      ' Stopping first makes each start of the timer produce exactly one capture.
      Me.Timer1.Stop()

      ' Minimieren, BMP aufnehmen, anzeigen
      Dim oldWindowState As FormWindowState = WindowState
      ' Minimizing and then sleeping 500 ms gives this form time to leave the screen, so it is not
      ' in the shot.
      Me.WindowState = FormWindowState.Minimized
      Threading.Thread.Sleep(500)
      Dim _Form2 As New Form2
      Dim shot As Bitmap = MakeScreenShot()
      _Form2.PictureBox1.Image = shot
      Me.WindowState = oldWindowState
      ' Text is the window title; ApplicationActivate treats it as a title because it is not
      ' numeric.
      ApplicationActivate(Text)
      _Form2.ShowDialog()
      Dim oldImage As Image = PictureBox1.Image
      PictureBox1.Image = _Form2.Image
      ' The previous picture is disposed only if Form2 did not hand the same object back.
      If oldImage IsNot Nothing AndAlso oldImage IsNot PictureBox1.Image Then oldImage.Dispose()
      _Form2.Dispose()
      ' The shot is kept only when it became the displayed image; otherwise this form owns it and
      ' frees it here.
      If shot IsNot PictureBox1.Image Then shot.Dispose()
      _Form2 = Nothing

      Label3.Visible = False
      Label3.Text = ""
      ApplicationActivate(Text)
      Button2.Focus()

      ' In automatic mode a failed save leaves the form open; a successful one returns focus to
      ' the /at window and closes.
      If _at.Length > 0 Then
        If Run() Then
          ApplicationActivate(_at)
          MyBase.Close()
        End If
      End If

    Catch ex As Exception
      MsgBox(ex.ToString)
    End Try
  End Sub

  ''' <summary>
  ''' A numeric argument is used as a process id, anything else as a window title; errors are
  ''' ignored so the capture flow continues.
  ''' </summary>
  Private Sub ApplicationActivate(ByRef sProcessId As String)
    Try
      Dim ProcessId As Integer = 0
      If Integer.TryParse(sProcessId, ProcessId) Then
        MelneNor.WinApi.ActivateWindow(ProcessId)
      Else
        MelneNor.WinApi.ActivateWindow(sProcessId)
      End If
    Catch ex As Exception

    End Try

  End Sub

  Private Function MakeScreenShot() As Bitmap
    ' The virtual screen spans all monitors, and its X,Y can be negative; copying from X,Y to 0,0
    ' shifts the whole area into the bitmap.
    Dim bmpScreenCapture As New Bitmap(SystemInformation.VirtualScreen.Width,
                                       SystemInformation.VirtualScreen.Height)
    ' Aufnahmequelle BMP Screenshot
    Using g As Graphics = Graphics.FromImage(bmpScreenCapture)
      ' Aufnehen BMP Screenshot
      g.CopyFromScreen(SystemInformation.VirtualScreen.X,
                        SystemInformation.VirtualScreen.Y,
                        0,
                        0,
                        SystemInformation.VirtualScreen.Size
                        )
    End Using

    Return bmpScreenCapture

  End Function

  Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
    Try
      If Run() Then
        MyBase.Close()
      End If
    Catch ex As Exception
      MsgBox(ex.ToString)
    End Try
  End Sub

  Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
    Try
      MyBase.Close()
    Catch ex As Exception
      MsgBox(ex.ToString)
    End Try
  End Sub

  Private Function Run() As Boolean
    Try
      ' With no image yet this counts as success, so Button2 closes without writing a file.
      If IsNothing(PictureBox1.Image) Then Return True

      ' Quotes are stripped from /fn; an empty name falls back to SyroNia.jpg in the Temp folder,
      ' with no versioning.
      Dim fn As String = _fn.Trim.Replace("""", "").Replace("'", "")
      If (fn.Length = 0) Then
        fn = Path.Combine(Environ("Temp"), "SyroNia.jpg")
      Else
        Dim folder As String = Path.GetDirectoryName(fn)
        If Not String.IsNullOrEmpty(folder) AndAlso Not Directory.Exists(folder) Then Directory.CreateDirectory(folder)
        If _v Then fn = GetFullFile(fn)
      End If
      ImageHandler.Save(PictureBox1.Image, fn, _p, _q)

      Return True
    Catch ex As Exception
      MsgBox(ex.ToString)
      Return False
    End Try
  End Function

  Private Function GetFullFile(fullFile As String) As String
    ' A name that does not exist yet is returned unchanged, so the first save uses the plain name.
    If IO.File.Exists(fullFile) Then
      Dim path As String = IO.Path.GetDirectoryName(fullFile)
      Dim name As String = IO.Path.GetFileNameWithoutExtension(fullFile)
      Dim ext As String = IO.Path.GetExtension(fullFile)
      ' Names with any text after "_" match. Example: with Test.bmp,
      ' Test_01.bmp and Test_03.bmp present, the result is Test_04.bmp.
      Dim files() As String = IO.Directory.GetFiles(If(String.IsNullOrEmpty(path), ".", path), name & "_*" & ext, SearchOption.TopDirectoryOnly)

      Dim Number As Integer = 0

      For Each file As String In files
        Dim part() As String = IO.Path.GetFileNameWithoutExtension(file).Split("_")
        ' The text after the last "_" is the version: "Test_03" gives 3, and a non-numeric suffix
        ' gives 0.
        Dim ver As Integer = CType(Val(part(part.Length - 1)), Integer)
        If Number < ver Then
          Number = ver
        End If
      Next
      ' If only Test.bmp exists, no file matches and the result is Test_01.bmp.
      Number += 1

      ' return value
      fullFile = IO.Path.Combine(path, name & Number.ToString("_00") & ext)
    End If
    Return fullFile
  End Function

End Class
