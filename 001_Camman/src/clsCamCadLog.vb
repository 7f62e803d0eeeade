' Links a CAM file to the CAD files it was made from, and picks a CAD file to import for it. A log
' file next to the CAM file, with the same base name and the CamCadLog extension, lists CAD
' filenames and stored hashes. CheckCadFiles reads that log, resolves each name against the CAM
' file's folder through GetCadFullFile, and compares hashes. GetImpFile chooses the import file
' according to the mode: either directly, or from a file list shown as a folder tree in a dialog,
' where SubPathPurge shapes the tree and GetFirstFileWithExtFromList preselects a node. Errors are
' shown in a message box and reported as False.
Imports System.IO
Imports System.Collections.Generic
Imports EvteVik.EvteVik
Imports Infragistics.Win.UltraWinTree
Imports System.Windows.Forms
Imports MelneNor




Public Class clsCamCadLog
	''' <summary>
	''' Extension of the log file that lists the CAD files with their hashes.
	''' </summary>
	Public Shared Extension As String = ".CamCadLog"

	Public Enum enumCamCadLog
		equal = 0
		unequal = 1
		missing = 2
		add = 3
	End Enum


	''' <summary>
	''' A name counts as absolute when it starts with "\\" or contains a colon; any other name is
	''' joined to the CAM file's folder. For example, camFile "D:\Job\a.cam" and cadFile
	''' "parts\b.dxf" give "D:\Job\parts\b.dxf".
	''' </summary>
	Public Shared Function GetCadFullFile(camFile As String, cadFile As String) As String
		If (Not cadFile.StartsWith("\\") AndAlso cadFile.IndexOf(":", StringComparison.CurrentCultureIgnoreCase) <= -1) Then
			cadFile = Path.Combine(Path.GetDirectoryName(camFile), cadFile)
		End If

		Return cadFile
	End Function

	''' <summary>
	''' Reverses GetCadFullFile by cutting the CAM folder and its backslash off the front, ignoring
	''' case. For example, "D:\Job\a.cam" with "D:\Job\parts\b.dxf" gives "parts\b.dxf", while files
	''' outside that folder come back unchanged.
	''' </summary>
	Public Shared Function GetCadFilenameRelative(camFile As String, cadFile As String) As String
		Dim strDirCam As String = Path.GetDirectoryName(camFile) & "\"
		If (cadFile.StartsWith(strDirCam, StringComparison.CurrentCultureIgnoreCase)) Then
			cadFile = cadFile.Substring(strDirCam.Length)
		End If

		Return cadFile
	End Function

	''' <summary>
	''' Returns True when there is nothing to check: no log, no table, or no rows. Returns False at
	''' the first CAD file that is missing or whose hash differs.
	''' </summary>
	Public Shared Function CheckCadFiles(camFile As String) As Boolean
		Try
			Dim cadLogFile As String = Path.ChangeExtension(camFile, ".CamCadLog")

			If (Not File.Exists(cadLogFile)) Then
				Return True
			End If

			Dim dsCamCadLog As New clsDsCamCadLog()
			dsCamCadLog.ReadXml(cadLogFile)

			If (dsCamCadLog.Tables.Count = 0) Then
				Return True
			End If

			If (dsCamCadLog.Tables(0).Rows.Count = 0) Then
				Return True
			End If

			Dim cadFilename As String = String.Empty
			Dim hashCadLog As String = String.Empty
			Dim hashFileCad As String = String.Empty
			Dim dateCad As Date = Date.MinValue
			Dim CadFullFile As String = String.Empty
			' result marks a failure, so the function returns its negation.
			Dim result As Boolean = False 'true = error
			For Each drCamCadLog As DataRow In dsCamCadLog.Tables(0).Rows
				cadFilename = CStr(drCamCadLog("CadFilename"))
				hashCadLog = CStr(drCamCadLog("CadHash"))
				CadFullFile = GetCadFullFile(camFile, cadFilename)
				If (New FileInfo(CadFullFile).Exists) Then
					' The comparison is an exact, case-sensitive string match, so the stored hash
					' text must have the same form as the text GetMD5HashFromFile returns.
					If (hashCadLog <> GetMD5HashFromFile(CadFullFile)) Then
						result = True
						Exit For
					End If
				Else
					result = True
					Exit For
				End If
			Next

			Return Not result

		Catch ex As Exception
			' Any exception, such as a malformed log or a missing column, is shown and counts as a
			' failed check.
			MsgBox(ex.Message, MsgBoxStyle.Critical)
			Return False
		End Try
	End Function


	''' <summary>
	''' strImpFile is cleared first and set only when a file is chosen. True means the caller may go
	''' on: a file was found, none was found, Ignore was pressed, or the mode needs no list. False
	''' means the dialog ended without OK or Ignore, or an exception occurred.
	''' </summary>
	Public Shared Function GetImpFile(ByRef Owner As IWin32Window, strFullFile As String, intDirType As Integer, strDirJob As String,
									  intPepsCamCadMode As clsPGAllUsersSettings.enumPepsCamCadMode, ByRef strImpFile As String) As Boolean
		Try
			Dim bRet As Boolean = False
			strImpFile = String.Empty
			Dim exts As String = clsGlobal.StA("PepsFileImportExts")

			Dim strDirFile As String = Path.GetDirectoryName(strFullFile)
			Dim strSearchPattern As String = Path.GetFileNameWithoutExtension(strFullFile) & ".*"
			' Bits 1 or 2 of intDirType widen the pattern from files sharing the base name to
			' every file. For example, "D:\Job\a.cam" gives "a.*", and with bit 1 set it gives
			' "*.*".
			If (intDirType And 1) = 1 Or (intDirType And 2) = 2 Then
				strSearchPattern = "*.*"
			End If

			Dim lf As List(Of String) = Nothing
			' CamCadStd takes the first file by extension without building a list.
			If (intPepsCamCadMode = clsPGAllUsersSettings.enumPepsCamCadMode.CamCadStd) Then
				strImpFile = clsGlobal.GetFirstFileWithExt(strFullFile, exts)
				Return True

			ElseIf (intPepsCamCadMode = clsPGAllUsersSettings.enumPepsCamCadMode.CamCadDlg) Then
				lf = GetFileListSearchPatternLike(strDirFile, 0, clsGlobal.FileSearchMode, strSearchPattern, exts)
			ElseIf (intPepsCamCadMode = clsPGAllUsersSettings.enumPepsCamCadMode.CamCadDlgAll) Then
				lf = GetFileListSearchPatternLike(strDirJob, -1, clsGlobal.FileSearchMode, strSearchPattern, exts)

			Else
				Return True
			End If

			' A single match is taken without a dialog. An empty list falls to the last Else and
			' still returns True with strImpFile empty.
			If (lf.Count = 1) Then
				strImpFile = lf(0)
				bRet = True

			ElseIf (lf.Count > 1) Then
				'Show Dialog
				Dim fileNameStartsWith As String = Path.GetFileNameWithoutExtension(strFullFile).ToLower

				Dim dlGetCamFile As New dlgInfo()
				dlGetCamFile.Name = "dlgCamCadImp"
				dlGetCamFile.Text = clsGlobal.Rm.GetString(dlGetCamFile.Name & "_Text", "CAD-Datei wählen ..")
				dlGetCamFile.Icon = clsGlobal.Rm.GetIcon("ToolFileImport")
				dlGetCamFile.Ignor_Button.Visible = True

				Dim ucTree As New Infragistics.Win.UltraWinTree.UltraTree()
				ucTree.BeginUpdate()
				ucTree.Font = New System.Drawing.Font("Consolas", 10.0!)
				ucTree.Dock = DockStyle.Fill
				ucTree.HideSelection = False

				' Icons are cached by extension, ignoring case, so each icon is fetched once.
				' Extensions are empty or start with a dot, so they never collide with the "Dir"
				' key.
				Dim dicIcon As New System.Collections.Generic.Dictionary(Of String, System.Drawing.Bitmap)(StringComparer.OrdinalIgnoreCase)
				dicIcon.Add("Dir", MelneNor.MyIcon.GetSmallIcon(Environment.SystemDirectory).ToBitmap)

				strDirJob = strDirJob
				Dim filename As String = String.Empty
				Dim autFilename As String = String.Empty
				Dim sf As String = String.Empty
				Dim subFolders As String() = Nothing
				Dim temp As String = String.Empty
				Dim nodes As Infragistics.Win.UltraWinTree.TreeNodesCollection = Nothing
				Dim node As Infragistics.Win.UltraWinTree.UltraTreeNode = Nothing
				Dim nodeExt As String = String.Empty
				For Each fileItem As String In lf
					filename = Path.GetFileName(fileItem)
					nodeExt = Path.GetExtension(fileItem)
					' The part of each file's folder below strDirJob, with its backslashes
					' trimmed, becomes the tree path. For example, "D:\Job" and
					' "D:\Job\sub\x\b.dxf" give "sub\x", which puts the file in the root when that
					' part is empty.
					sf = SubPathPurge(Path.GetDirectoryName(fileItem).Substring(strDirJob.Length))
					nodes = ucTree.Nodes
					If (sf.Length > 0) Then
						temp = String.Empty
						subFolders = sf.Split("\"c)
						' Folder nodes are keyed by their full path, "D:\Job\sub" and then
						' "D:\Job\sub\x". Files that share a folder therefore find the existing
						' node through Exists instead of adding a duplicate key.
						For f As Integer = 0 To subFolders.Length - 1
							If (f = 0) Then
								temp = PathCombine(strDirJob, subFolders(f))
								If (nodes.Exists(temp)) Then
									node = nodes(temp)
								Else
									node = nodes.Add(temp, subFolders(f))
									node.Tag = 0 'Folder
									node.Override.NodeAppearance.Image = dicIcon("Dir")
								End If
								nodes = node.Nodes
							Else
								temp = temp & "\" & subFolders(f)
								If (nodes.Exists(temp)) Then
									node = nodes(temp)
								Else
									node = nodes.Add(temp, subFolders(f))
									node.Tag = 0 'Folder
									node.Override.NodeAppearance.Image = dicIcon("Dir")
								End If
								nodes = node.Nodes
							End If
						Next
						' File nodes are keyed by the file's full path, and that key becomes
						' strImpFile. Tag 1 marks a file, and Tag 0 marks a folder.
						node = nodes.Add(fileItem, filename)
						node.Tag = 1 'File
						If (Not dicIcon.ContainsKey(nodeExt)) Then
							' A file without an extension takes the icon of its own path, stored
							' under the empty key, so all such files show the first one's icon.
							If (nodeExt.Length = 0) Then
								dicIcon.Add(nodeExt, MelneNor.MyIcon.GetSmallIcon(fileItem).ToBitmap)
							Else
								dicIcon.Add(nodeExt, MelneNor.MyIcon.GetSmallIcon(nodeExt).ToBitmap)
							End If
						End If
						node.Override.NodeAppearance.Image = dicIcon(nodeExt)

					Else
						'files in root folder
						node = nodes.Add(fileItem, filename)
						node.Tag = 1 'File
						If (Not dicIcon.ContainsKey(nodeExt)) Then
							If (nodeExt.Length = 0) Then
								dicIcon.Add(nodeExt, MelneNor.MyIcon.GetSmallIcon(fileItem).ToBitmap)
							Else
								dicIcon.Add(nodeExt, MelneNor.MyIcon.GetSmallIcon(nodeExt).ToBitmap)
							End If
						End If
						node.Override.NodeAppearance.Image = dicIcon(nodeExt)
					End If
				Next


				ucTree.ExpandAll()
				ucTree.EndUpdate(True)

				' Preselection order: the CAM base name with the first import extension in list
				' order that is present; otherwise any file in the CAM folder starting with the
				' base name; otherwise the first file in the CAM folder; otherwise the first root
				' node.
				Dim ActiveKey As String = CStr(GetFirstFileWithExtFromList(strFullFile, exts, lf))
				If (ActiveKey Is Nothing) Then
					ActiveKey = lf.Find(Function(f) f.StartsWith(Path.Combine(strDirFile, fileNameStartsWith), StringComparison.CurrentCultureIgnoreCase))
					If (ActiveKey Is Nothing) Then
						ActiveKey = lf.Find(Function(f) f.StartsWith(strDirFile & "\", StringComparison.CurrentCultureIgnoreCase))
					End If
				End If

				If (ActiveKey IsNot Nothing) Then
					node = ucTree.GetNodeByKey(ActiveKey)
					If (node IsNot Nothing) Then
						ucTree.ActiveNode = node
						node.Selected = True
					End If
				Else
					node = ucTree.Nodes(0)
					ucTree.ActiveNode = node
					node.Selected = True
				End If

				dlGetCamFile.Panel1.Controls.Add(ucTree)
				dlGetCamFile.Panel1.TabIndex = 0

				' A double-click acts like OK. The handler is removed once the dialog has closed.
				AddHandler ucTree.DoubleClick, AddressOf dlGetCamFile.OK_Button_Click

				dlGetCamFile.ShowDialog(Owner)

				If (dlGetCamFile.DialogResult = System.Windows.Forms.DialogResult.OK) Then
					If (ucTree.SelectedNodes.Count > 0) Then
						node = ucTree.SelectedNodes(0)
						If (node.Tag = 1) Then 'File
							strImpFile = node.Key
						Else
							' A folder node has at least one child, because it is only made on
							' the way to a file; the first file down its first children is taken.
							Do While (node.Tag <> 1)
								node = node.Nodes(0)
							Loop
							strImpFile = node.Key
						End If
					End If
					bRet = True
				ElseIf (dlGetCamFile.DialogResult = System.Windows.Forms.DialogResult.Ignore) Then
					bRet = True
				End If
				RemoveHandler ucTree.DoubleClick, AddressOf dlGetCamFile.OK_Button_Click
				dlGetCamFile.Dispose()
				dlGetCamFile = Nothing

			Else '0
				bRet = True
			End If

			Return bRet
		Catch ex As Exception
			MsgBox(ex.Message, MsgBoxStyle.Critical)
			Return False
		End Try
	End Function


	''' <summary>
	''' Strips backslashes from both ends, so "\sub\x\" becomes "sub\x".
	''' </summary>
	Private Shared Function SubPathPurge(subPath As String) As String
		Try
			Do While (subPath.StartsWith("\"))
				subPath = subPath.Substring(1, subPath.Length - 1)
			Loop
			Do While (subPath.EndsWith("\"))
				subPath = subPath.Substring(0, subPath.Length - 1)
			Loop
			Return subPath
		Catch ex As Exception
			Return subPath
		End Try
	End Function


	''' <summary>
	''' Each entry of the semicolon list loses any "*" and gains a leading dot, so "*.dxf" and "dxf"
	''' both become ".dxf". The first entry whose CAM-path variant prefixes a listed file wins, and
	''' Nothing is returned when none does.
	''' </summary>
	Private Shared Function GetFirstFileWithExtFromList(strFile As String, strExts As String, ByRef lf As List(Of String)) As Object
		Dim strTmp As String = String.Empty
		Dim aExt As String()
		Dim ext As String
		Dim lfile As String = Nothing

		aExt = strExts.Split(";"c)
		For Each ext In aExt
			If (ext.IndexOf("*") > -1) Then
				ext = ext.Replace("*", "")
			End If
			If (Not ext.StartsWith(".")) Then
				ext = "." & ext
			End If
			strTmp = System.IO.Path.ChangeExtension(strFile, ext)
			lfile = lf.Find(Function(f) f.StartsWith(strTmp, StringComparison.CurrentCultureIgnoreCase))
			If (lfile IsNot Nothing) Then
				Return lfile
			End If
		Next
		Return Nothing
	End Function

End Class
