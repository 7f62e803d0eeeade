' Opens or creates a document in a COM-automated CAD application for a given file path and fills
' the document's user-defined properties from a data row. Open first loads the program path,
' arguments, working folder, wait time, template folder and property list from clsGlobal.StA into
' shared fields. It then attaches to or starts the application, reuses an already open document or
' opens or creates one from a template, and finally calls PropertySet. The helpers read those
' shared fields, so they work only after Open has filled them. GetPath resolves the installation
' folder from the registry for the $(IvPath) placeholder.
Imports System.Collections.Generic
Imports System.Linq
Imports System.IO
Imports System.Threading
Imports Microsoft.Win32
Imports System.Data

Public Class clsInventor

	''' <summary>
	''' Programmatic identifier passed to GetObject and CreateObject; Open overwrites it from the
	''' stored setting on every call.
	''' </summary>
	Private Shared _Classname As String = "Inventor.Application"
	Private Shared _Prg As String = ""
	Private Shared _Args As String = ""
	Private Shared _Wrd As String = ""
	''' <summary>
	''' Milliseconds to pause between the started process becoming idle and the first GetObject
	''' attempt in GetAppFromPrg.
	''' </summary>
	Private Shared _wt As Integer = 1000
	Private Shared _TplDir As String = ""
	''' <summary>
	''' Semicolon-separated property names that PropertySet creates on the document when they are
	''' missing.
	''' </summary>
	Private Shared _Props As String = ""

	Public Shared Sub Open(ByVal file As String)
		Try
			' use stored classname
			_Classname = CStr(clsGlobal.StA("InventorClassname", _Classname))

			' The $(IvPath) default applies only when the key is absent; a stored value, even an
			' empty one, is used as it stands.
			If Not clsGlobal.StA.ContainsKey("InventorPrg") Then
				_Prg = CStr(clsGlobal.StA("InventorPrg", "$(IvPath)\Inventor.exe"))
			Else
				_Prg = CStr(clsGlobal.StA("InventorPrg", ""))
			End If
			' The placeholder match ignores case, so a stored "$(ivpath)\x.exe" is also expanded
			' with the registry path.
			If _Prg.IndexOf("$(IvPath)", StringComparison.CurrentCultureIgnoreCase) > -1 Then
				_Prg = Replace(_Prg, "$(IvPath)", GetPath(), , , CompareMethod.Text)
			End If
			_Args = CStr(clsGlobal.StA("InventorArgs", ""))
			If Not clsGlobal.StA.ContainsKey("InventorWrd") Then
				_Wrd = CStr(clsGlobal.StA("InventorWrd", "$(IvPath)"))
			Else
				_Wrd = CStr(clsGlobal.StA("InventorWrd", ""))
			End If
			If _Wrd.IndexOf("$(IvPath)", StringComparison.CurrentCultureIgnoreCase) > -1 Then
				_Wrd = Replace(_Wrd, "$(IvPath)", GetPath(), , , CompareMethod.Text)
			End If
			_wt = CInt(clsGlobal.StA("InventorWt", 1000))
			_TplDir = CStr(clsGlobal.StA("InventorTplDir", ""))
			' Placeholders are replaced only in a non-empty folder; an empty value makes
			' GetTemplate fall back to the design project's template path.
			If _TplDir.Length > 0 Then
				_TplDir = EvteVik.EvteVik.PathReplacePlaceholder(_TplDir)
			End If
			_Props = CStr(clsGlobal.StA("InventorProps", ""))

			' Zu prüfen, ob jeweilige Application gestartet,
			' sonst erstellen!
			Dim app = GetApp()
			' falls Window is minimized
			AppActivate2(app)

			' Runs before any document is opened, so the folder of the target file is written even
			' if opening fails later.
			InvHsmSetSheetFolder(file)

			Dim doc = Nothing

			' An existing file is reused if already open, matched by full name ignoring case, and
			' opened otherwise; a missing file is created and saved under that path.
			If IO.File.Exists(file) Then
				doc = GetDoc(app, file)
				If Not doc Is Nothing Then
					' doc activate
					doc.Activate()
					If doc.Views.Count > 0 Then
						' Uses the same window-state values as AppActivate2, here applied to the
						' document's first view.
						If doc.Views(1).WindowState = 32515 Then
							doc.Views(1).WindowState = 32514
						End If
					End If
				Else
					' open
					doc = app.Documents.Open(file)
				End If
			Else
				' Returns an empty string when no template folder is found, no file of the
				' extension exists there, or the dialog is cancelled; the branch below then adds a
				' document without a template.
				Dim tpl = GetTemplate(app, file)
				Dim ext As String = Path.GetExtension(file).ToLower
				If tpl.Length = 0 Then
					' The document type follows the extension alone; .dwg and .idw both give a
					' drawing, and an unlisted extension gives the unknown type.
					If ext = ".dwg" Then
						doc = app.Documents.Add(IvDocumentTypeEnum.kDrawingDocumentObject)
					ElseIf ext = ".iam" Then
						doc = app.Documents.Add(IvDocumentTypeEnum.kAssemblyDocumentObject)
					ElseIf ext = ".idw" Then
						doc = app.Documents.Add(IvDocumentTypeEnum.kDrawingDocumentObject)
					ElseIf ext = ".ipn" Then
						doc = app.Documents.Add(IvDocumentTypeEnum.kPresentationDocumentObject)
					ElseIf ext = ".ipt" Then
						doc = app.Documents.Add(IvDocumentTypeEnum.kPartDocumentObject)
					Else
						doc = app.Documents.Add(IvDocumentTypeEnum.kUnknownDocumentObject)
					End If
				Else
					If ext = ".dwg" Then
						doc = app.Documents.Add(IvDocumentTypeEnum.kDrawingDocumentObject, tpl, True)
					ElseIf ext = ".iam" Then
						doc = app.Documents.Add(IvDocumentTypeEnum.kAssemblyDocumentObject, tpl, True)
					ElseIf ext = ".idw" Then
						doc = app.Documents.Add(IvDocumentTypeEnum.kDrawingDocumentObject, tpl, True)
					ElseIf ext = ".ipn" Then
						doc = app.Documents.Add(IvDocumentTypeEnum.kPresentationDocumentObject, tpl, True)
					ElseIf ext = ".ipt" Then
						doc = app.Documents.Add(IvDocumentTypeEnum.kPartDocumentObject, tpl, True)
					Else
						doc = app.Documents.Add(IvDocumentTypeEnum.kUnknownDocumentObject, tpl, True)
					End If
				End If

				' The target folder must exist before SaveAs, because a new document has no path
				' yet.
				EvteVik.EvteVik.FileDirectoryCreate(file)
				doc.SaveAs(file, False)
			End If
			' Legt die User Defined Properties des Dokuments an
			PropertySet(doc)
		Catch ex As Exception
			' Errors are shown to the user and not rethrown, so callers of Open never see an
			' exception.
			MsgBox(ex.ToString, MsgBoxStyle.Critical)
		End Try
	End Sub

	Private Shared Function GetApp() As Object
		Try
			Dim ret As Object = Nothing
			Try
				' Attaches to a running instance first; only on failure is a program started or a
				' new COM object created.
				ret = GetObject(Nothing, _Classname)
			Catch ex As Exception
				' GetObject failed, the application is not running
				If File.Exists(_Prg) Then
					' If only parameter "_Prg" defined
					GetAppFromPrg()
					' If programm running then GetObject will be successful
					ret = GetObject(Nothing, _Classname)
				Else
					' Used when the configured program file does not exist, leaving the start-up
					' to COM.
					ret = CreateObject(_Classname, "")
				End If
			End Try
			ret.visible = True
			Return ret
		Catch ex As Exception
			Throw
		End Try
	End Function

	Private Shared Sub GetAppFromPrg()
		Try
			Dim ret As Object = Nothing
			Dim sw As New Stopwatch
			' A single stopwatch is restarted, not reset, between the three wait phases, so the
			' 50000 ms limit covers their combined time, excluding the Thread.Sleep(_wt) pause.
			Dim _tout As Long = 50000 ' msec

			' Processstart
			sw.Start()
			Dim psi As New System.Diagnostics.ProcessStartInfo(_Prg, _Args)
			If Directory.Exists(_Wrd) Then
				psi.WorkingDirectory = _Wrd
			End If
			Dim ps As Process = Process.Start(psi)
			' WaitForInputIdle(500) plus the 500 ms sleep makes each loop pass take up to about
			' one second until the new process takes input.
			Do Until ps.WaitForInputIdle(500)
				If sw.ElapsedMilliseconds >= _tout Then
					MelneNor.MyMsgBox.Show("Timeout by start process : '" & _Prg & "'!", MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
					ps.Dispose()
					Exit Sub
				End If
				Thread.Sleep(500)
			Loop
			sw.Stop()
			ps.Dispose()
			ps = Nothing
			Thread.Sleep(_wt)

			' GetObject
			sw.Start()
			' GetObject fails until the started process has registered itself, so the call is
			' retried every 500 ms.
			Do While IsNothing(ret)
				Try
					ret = GetObject(Nothing, _Classname)
					ret.Visible = True
					Exit Do
				Catch ex As Exception
					ret = Nothing
				End Try
				If sw.ElapsedMilliseconds >= _tout Then
					MelneNor.MyMsgBox.Show("Timeout by GetObject : '" & _Classname & "'!", MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
					Exit Sub
				End If
				Thread.Sleep(500)
			Loop
			sw.Stop()

			' Ready abfragen
			sw.Start()
			' Even after attaching, the application may still be loading; its Ready property is
			' polled until it turns true.
			Do Until CBool(ret.Ready)
				If sw.ElapsedMilliseconds >= _tout Then
					MelneNor.MyMsgBox.Show("Timeout by App Ready : '" & _Classname & "'!", MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
					Exit Sub
				End If
				Thread.Sleep(500)
			Loop
			sw.Stop()
		Catch ex As Exception
			Throw
		End Try
	End Sub

	Private Shared Sub AppActivate2(ByRef app As Object)
		'Before using SendKeys or AppActivate, it is necessary to restore and gain focus for the window
		app.visible = True
		' A window state of 32515 is replaced with 32514 before activation, because activation
		' needs a restored window.
		If app.WindowState = 32515 Then
			app.WindowState = 32514
		End If

		' at first .netFx
		AppActivate(app.Caption)
		' attention, workaround!
		MelneNor.WinApi.ActivateWindow(app.Caption)
	End Sub

	Private Shared Function GetDoc(ByRef app As Object, ByVal file As String) As Object
		Try
			Dim ret As Object = Nothing

			' Compares each open document's full file name with the requested path, ignoring case;
			' Nothing means the file is not open.
			For Each ret In app.documents
				If ret.FullFileName.tolower = file.ToLower Then
					Return ret
				End If
			Next

			Return Nothing
		Catch ex As Exception
			Throw
		End Try
	End Function

	Private Shared Function GetTemplate(ByRef app As Object, ByVal file As String) As String
		Try
			Dim ret As String = ""
			' Extension without the dot, e.g. "C:\a\b.ipt" gives "ipt", used for the file search
			' and the dialog filter "ipt files (*.ipt)|*.ipt".
			Dim ext As String = Path.GetExtension(file).ToLower.Replace(".", "")

			' at first use for create native design project
			Dim tplDir As String = _TplDir
			If Not Directory.Exists(_TplDir) Then
				'Try to use Design Project
				For Each tplDir In CType(app.DesignProjectManager.ActiveDesignProject.TemplatesPath.Split(";"), String())
					Exit For
				Next
			End If

			If Directory.Exists(tplDir) Then
				' The dialog is offered only if at least one file with this extension exists
				' anywhere below the folder.
				If Directory.GetFiles(tplDir, "*." & ext, SearchOption.AllDirectories).Length > 0 Then
					Dim dlg As New OpenFileDialog

					dlg.CheckFileExists = True
					dlg.Multiselect = False
					dlg.InitialDirectory = tplDir
					dlg.Filter = String.Format("{0} files (*.{0})|*.{0}", ext)

					' Handle of the application's main window
					Dim myMainWindow As IntPtr = New IntPtr(CInt(app.MainFrameHWND))
					' Call ShowDialog with an owner
					If dlg.ShowDialog(New MelneNor.WindowWrapper(myMainWindow)) = DialogResult.OK Then
						ret = dlg.FileName
					End If

					dlg.Dispose()
					dlg = Nothing
				End If
			End If

			Return ret
		Catch ex As Exception
			Throw
		End Try
	End Function

	Private Shared Sub PropertySet(ByRef doc As Object)
		Try
			Dim dr As DataRow = clsMain.GetDr
			' Without a current data row, no properties are created or updated.
			If dr Is Nothing Then Exit Sub

			Dim ips As Object = doc.PropertySets("User Defined Properties")
			' Define user properties here to exist, used for dokument templates specially for native action!
			If _Props.Length > 0 Then
				For Each prop As String In _Props.Split(";"c)
					Try
						' Lookup by name throws for a missing property; the Catch branch then
						' creates it with a default matching the column's data type.
						Dim ip As Object = ips.Item(prop)
					Catch ex As Exception
						If dr.Table.Columns.Contains(prop) Then
							Dim dc As DataColumn = dr.Table.Columns(prop)
							If dc.DataType Is GetType(Boolean) Then
								ips.Add(False, dc.ColumnName)
							ElseIf dc.DataType Is GetType(DateTime) Then
								ips.Add(Now, dc.ColumnName)
							ElseIf dc.DataType Is GetType(Short) Then
								ips.Add(0, dc.ColumnName)
							ElseIf dc.DataType Is GetType(Integer) Then
								ips.Add(0, dc.ColumnName)
							ElseIf dc.DataType Is GetType(Double) Then
								ips.Add(0.0, dc.ColumnName)
							Else
								ips.Add(" ", dc.ColumnName)
							End If
						Else
							' A name with no matching column is still created, holding a single
							' space.
							ips.Add(" ", prop)
						End If
					End Try
				Next
			End If

			' then try with using field and database names
			For Each ip In ips
				' If Exists
				If dr.Table.Columns.Contains(ip.Name) Then
					Dim val As String = dr.Item(ip.Name).ToString
					Dim comp As String = ip.Value.ToString
					' Values are compared as strings, so an unchanged value is not written again.
					If val <> comp Then
						' Conversion follows the property's current value type, with a fallback
						' when parsing fails; e.g. row text "12.5" on a Double property parses to
						' 12.5, while "abc" writes 0.0.
						If TypeOf ip.Value Is Boolean Then
							Dim dummy As Boolean = False
							If Boolean.TryParse(val, dummy) Then
								ip.Value = dummy
							Else
								ip.Value = False
							End If
						ElseIf TypeOf ip.Value Is DateTime Then
							Dim dummy As DateTime = Date.MinValue
							If DateTime.TryParse(val, dummy) Then
								ip.Value = dummy
							Else
								ip.Value = Now
							End If
						ElseIf TypeOf ip.Value Is Integer Then
							Dim dummy As Integer = 0
							If Integer.TryParse(val, dummy) Then
								ip.Value = dummy
							Else
								ip.Value = 0
							End If
						ElseIf TypeOf ip.Value Is Double Then
							Dim dummy As Double = 0.0
							If Double.TryParse(val, dummy) Then
								ip.Value = dummy
							Else
								ip.Value = 0.0
							End If
						Else
							ip.Value = val
						End If
					End If
				End If
			Next
		Catch ex As Exception
			Throw
		End Try
	End Sub

	Public Shared Function GetPath() As String
		Dim _dnl As New Dictionary(Of String, String)

		' The 32-bit registry view is read first, then the 64-bit view, keyed by full key name.
		Dim baseKey As RegistryKey = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32)
		If baseKey IsNot Nothing Then
			' Build product registry key identifier
			Dim productPath As String = "Software\Autodesk\Inventor"
			' Open Product Registry
			Dim productKey As RegistryKey = baseKey.OpenSubKey(productPath, False)
			If productKey IsNot Nothing Then
				For Each ver In productKey.GetSubKeyNames
					' command subkey identifier
					Dim cmdKey = productKey.OpenSubKey(ver, False)
					If cmdKey IsNot Nothing Then
						Dim cmdValue As String = CStr(cmdKey.GetValue("InventorLocation"))
						If cmdValue IsNot Nothing AndAlso cmdValue.Trim.Length > 0 Then
							' Add cannot meet a duplicate here, because the dictionary starts
							' empty and subkey names within one key are unique.
							_dnl.Add(cmdKey.Name, EvteVik.EvteVik.PathPurge(cmdValue))
						End If
						cmdKey.Close()
					End If
				Next
				productKey.Close()
			End If
			baseKey.Close()
		End If
		baseKey = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry64)
		If baseKey IsNot Nothing Then
			' Build product registry key identifier
			Dim productPath As String = "Software\Autodesk\Inventor"
			' Open Product Registry
			Dim productKey As RegistryKey = baseKey.OpenSubKey(productPath, False)
			If productKey IsNot Nothing Then
				For Each ver In productKey.GetSubKeyNames
					' command subkey identifier
					Dim cmdKey = productKey.OpenSubKey(ver, False)
					If cmdKey IsNot Nothing Then
						Dim cmdValue As String = CStr(cmdKey.GetValue("InventorLocation"))
						If cmdValue IsNot Nothing AndAlso cmdValue.Trim.Length > 0 Then
							' The indexer lets an entry from the 64-bit view replace the 32-bit
							' entry with the same key name instead of throwing.
							_dnl(cmdKey.Name) = EvteVik.EvteVik.PathPurge(cmdValue)
						End If
						cmdKey.Close()
					End If
				Next
				productKey.Close()
			End If
			baseKey.Close()
		End If
		' An empty result leaves $(IvPath) replaced with nothing in Open.
		If _dnl.Count = 0 Then
			Return ""
		Else
			' Returns the location of the last entry in the dictionary's enumeration; e.g. subkeys
			' A and B in the 32-bit view and B and C in the 64-bit view return C's location.
			Return _dnl(_dnl.Keys.ElementAtOrDefault(_dnl.Count - 1))
		End If
	End Function

	Private Shared Sub InvHsmSetSheetFolder(ByVal file As String)
		' An empty path is skipped, since GetDirectoryName has no folder to give for it.
		If Not file.Length = 0 Then
			Dim folder As String = IO.Path.GetDirectoryName(file)
			Dim rk As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\Autodesk\Inventor HSM\ui", True)
			If rk IsNot Nothing Then
				Dim svalue As String = CType(rk.GetValue("setup sheet folder"), String)
				' The value is written only when it already exists and differs ignoring case; a
				' missing key or value is not created.
				If svalue IsNot Nothing AndAlso Not folder.ToLower = svalue.ToLower Then
					'Sichern
					rk.SetValue("setup sheet folder", folder)
				End If
				rk.Close()
			End If
		End If
	End Sub

	''' <summary>
	''' Members are passed as the first argument of Documents.Add in Open to choose the type of a
	''' new document.
	''' </summary>
	Private Enum IvDocumentTypeEnum
		''' Represents a drawing document.
		kDrawingDocumentObject = 12292
		''' Represents a part document.
		kPartDocumentObject = 12290
		''' The Document is not one of the valid types.
		kUnknownDocumentObject = 12289
		''' Represents an assembly document. 
		kAssemblyDocumentObject = 12291
		''' Represents a presentation document.
		kPresentationDocumentObject = 12293
	End Enum

End Class
