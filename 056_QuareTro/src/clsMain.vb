' Lets the user pick one or more files in an open-file dialog and copies them into a target
' directory, driven entirely by slash-style command-line options. Main parses the options into a
' dictionary, makes sure the target directory exists, works out a naming mode, then shows the
' dialog and copies each selected file. The shared fields hold the raw command line and the
' optional owner window handle for the dialog.
Imports System.Windows.Forms

Public Class clsMain
    ''' <summary>
    ''' Values are bit flags; only file, dirAll and dirJob are ever chosen, and only file changes
    ''' how copies are named.
    ''' </summary>
    Private Enum EnumCamDirType
        file = 0
        dirAll = 1
        dirJob = 2
        dirNc = 4
        dirOpt = 8
    End Enum
    ''' <summary>
    ''' Stays zero when no /hwnd option is given, in which case the dialog is shown without an
    ''' owner.
    ''' </summary>
    Private Shared _Hwnd As IntPtr = IntPtr.Zero
    Private Shared _Command As String = ""

    ' /hwnd 100976162 /filter Image Files(*.BMP;*.JPG;*.GIF)|*.BMP;*.JPG;*.GIF|All files (*.*)|*.* /source D:\temp\Source /target D:\temp\Target
    ' /hwnd 100976162 /filter bmp Files (*.BMP)|*.BMP|jpg Files (*.JPG)|*.JPG|gif Files (*.GIF)|*.GIF|All files (*.*)|*.* /source D:\temp\Source /target D:\temp\Target
    <STAThread>
    Public Shared Sub Main()
        Try
            _Command = Microsoft.VisualBasic.Command
            Clipboard.Clear()
            ' The raw command line is also placed on the clipboard, after clearing it.
            If _Command.Length > 0 Then Clipboard.SetText(_Command)
            Dim iFilters As Generic.Dictionary(Of String, String)
            iFilters = MelneNor.Common.GetCommandLineArgs(_Command)
            If iFilters.ContainsKey("hwnd") Then _Hwnd = CLng(iFilters("hwnd"))

            Dim iFilter As String = ""
            If iFilters.ContainsKey("filter") Then iFilter = iFilters("filter")

            Dim iSource As String = ""
            If iFilters.ContainsKey("source") Then iSource = iFilters("source")

            Dim iTarget As String = ""
            If iFilters.ContainsKey("target") Then iTarget = iFilters("target")

            ' An absent or empty /target leaves iTarget empty, so the existence check below fails
            ' and the usage message is shown.
            If iTarget.Length > 0 AndAlso Not IO.Directory.Exists(iTarget) Then
                Dim iDi As System.IO.DirectoryInfo = System.IO.Directory.CreateDirectory(iTarget)
            End If
            If Not IO.Directory.Exists(iTarget) Then
                MelneNor.MyMsgBox.Show("Target directory '" & iTarget & "' is missing!" & vbNewLine & vbNewLine & _
                                     "Parameters:" & vbNewLine & _
                                     "/hwnd 0" & vbNewLine & _
                                     "/filter Image Files(*.BMP;*.JPG;*.GIF)|*.BMP;*.JPG;*.GIF|All files (*.*)|*.* " & vbNewLine & _
                                     "/source C:\Temp\Source" & vbNewLine & _
                                     "/target C:\Temp\Target", MsgBoxStyle.Critical, Nothing)
                Return
            End If

            Dim iFilename As String = ""
            Dim iDirType As EnumCamDirType = EnumCamDirType.dirAll
            If iFilters.ContainsKey("filename") Then
                iFilename = iFilters("filename")
                Try
                    ' The number is read as flags, with dirAll taking precedence over dirJob: 3
                    ' gives dirAll, 6 gives dirJob, and 4 gives file. Non-numeric text throws and
                    ' falls to file.
                    If iFilters.ContainsKey("dirtype") Then iDirType = CType(CInt(iFilters("dirtype")), EnumCamDirType)
                    If (iDirType And EnumCamDirType.dirAll) = EnumCamDirType.dirAll Then
                        iDirType = EnumCamDirType.dirAll
                    ElseIf (iDirType And EnumCamDirType.dirJob) = EnumCamDirType.dirJob Then
                        iDirType = EnumCamDirType.dirJob
                    Else
                        iDirType = EnumCamDirType.file
                    End If
                Catch ex As Exception
                    iDirType = EnumCamDirType.file
                End Try
            End If

            Dim oRet As DialogResult = DialogResult.Cancel
            Dim oOpenFileDialog1 As New OpenFileDialog

            If iFilter.Length > 0 Then oOpenFileDialog1.Filter = iFilter
            If iSource.Length > 0 Then oOpenFileDialog1.InitialDirectory = iSource
            oOpenFileDialog1.Multiselect = True

            ' With a handle, the dialog is shown with that window as its owner.
            If _Hwnd = IntPtr.Zero Then
                oRet = oOpenFileDialog1.ShowDialog
            Else
                oRet = oOpenFileDialog1.ShowDialog(New MelneNor.WindowWrapper(_Hwnd))
            End If
            If oRet = DialogResult.OK Then
                For Each iFile As String In oOpenFileDialog1.FileNames
                    Dim iTargetFile As String = IO.Path.Combine(iTarget, IO.Path.GetFileName(iFile))
                    ' In file mode, every copy is named from /filename plus the selected file's
                    ' own extension, e.g. "part" and "a.JPG" give "part.JPG".
                    If iDirType = EnumCamDirType.file Then iTargetFile = IO.Path.Combine(iTarget, iFilename & IO.Path.GetExtension(iFile))
                    ' Mono's CopyFile with UIOption copies folders only, so the copy runs without the
                    ' shell's dialog and replaces an existing file.
                    My.Computer.FileSystem.CopyFile(iFile, iTargetFile, True)
                    Dim iFileInfo As New IO.FileInfo(iTargetFile)
                    If iFileInfo.Exists Then
                        ' Clears any read-only attribute the copy carries over, so the target file
                        ' stays writable.
                        If iFileInfo.IsReadOnly Then iFileInfo.IsReadOnly = False
                    End If
                Next
            End If
            oOpenFileDialog1 = Nothing
        Catch ex As Exception
            ' Any failure anywhere in Main ends in this system-modal box showing the full
            ' exception text.
            MsgBox(ex.ToString, MsgBoxStyle.Critical + MsgBoxStyle.SystemModal)
        End Try
    End Sub
End Class
