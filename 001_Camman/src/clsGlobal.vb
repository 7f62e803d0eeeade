''' <summary>
''' Holds application-wide shared state and helpers: settings and resource managers, license flags,
''' row colours, timeouts, lazily built data sets, path lookups, XML-to-hashtable conversion,
''' localization of the UI component library, database setup and path validation. DsLayCols and
''' DsNcDataMachine build their data on first read, and DsLayCols keeps CharacterCasingCount in step
''' so GetStrCharacterCasing can skip lookups when no column needs casing. LoadDataRows reads the
''' connection from StA, works on the filenames queued through LoadDataRowsAdd, and empties that
''' queue when it finishes. The Check functions return an empty string when a path passes and
''' otherwise return lines prefixed with "!", a marker character or "?".
''' </summary>
Public Class clsGlobal
	''' <summary>
	''' Rm supplies texts by key with a fallback to HashTableCaptionLocalize, GetDcDefault and
	''' LoadDataRows. As a Shared field with no initializer it is Nothing until assigned, so it must
	''' be set before those are called.
	''' </summary>
	Public Shared Rm As MelneNorResources.MelneNorResourceManager
	Public Shared RmCustomer As MelneNorResources.MelneNorResourceManager
	''' <summary>
	''' StA is read by FontSize and by the "DcCnn" entry used in DsNcDataMachineRefresh and
	''' LoadDataRows. Only FontSize checks it for Nothing first.
	''' </summary>
	Public Shared StA As MelneNorSettings.MelneNorSettings
	Public Shared StU As MelneNorSettings.MelneNorSettings
	Public Shared StL As MelneNorSettings.MelneNorSettings
	Public Shared Pro As clsProcess
	Public Shared Size12 As New Size(12, 12)
	Public Shared Size16 As New Size(16, 16)
	Public Shared Size24 As New Size(24, 24)
	Public Shared bolLayoutRemove As Boolean = False
	Public Shared LayoutSave As Boolean = True
	Public Shared Country As String = "049"

#Region "Import"
	Public Shared Depth As Integer = -1
	Public Shared FileSearchMode As EvteVik.enumFileSearchMode
	Public Shared WinApiPostMessageSleep As Integer = 100
	Public Shared WinApiPostMessageDoEvents As Boolean = True
#End Region 'Import

#Region "LizenzInfo"
	''' <summary>
	''' The license values start at their "no" values: no firm code type and both feature flags
	''' False until something assigns them.
	''' </summary>
	Public Shared LicenseFirmCodeType As clsCodeMeter.cmFirmCodeType = clsCodeMeter.cmFirmCodeType.cmFCNo
	Public Shared LicenseCam As Boolean = False
	Public Shared LicenseNst As Boolean = False
#End Region 'LizenzInfo

#Region "DataRow Colors"
	''' <summary>
	''' The six colour suffixes match the six per-type data forms that LoadDataRows fills (Asm, Elc,
	''' Ord, Prg, Prt, Sht).
	''' </summary>
	Public Shared ColorAsm As Color = Color.Thistle
	Public Shared ColorElc As Color = Color.Lavender
	Public Shared ColorOrd As Color = Color.NavajoWhite
	Public Shared ColorPrg As Color = Color.PowderBlue
	Public Shared ColorPrt As Color = Color.LightGreen
	Public Shared ColorSht As Color = Color.PaleGoldenrod
#End Region 'DataRow Colors

#Region "DB"
	''' <summary>
	''' With ADO.NET's OverwriteChanges, a command builder puts only the primary key in the WHERE
	''' clause of UPDATE and DELETE commands, so the last write wins instead of raising a
	''' concurrency error.
	''' </summary>
	Public Shared CbConflictOption As ConflictOption = ConflictOption.OverwriteChanges
	Public Shared IsDbReadOnly As Boolean = True
#End Region 'DB

#Region "RowFilter"
	Public Shared RowFilterTimerInterval As Integer = 1
#End Region 'RowFilter

#Region "Task"
	''' <summary>
	''' Only TaskTimeoutDvrr is read in this class, where LoadDataRows passes it to MyTask.Run.
	''' </summary>
	Public Shared TaskTimeoutDataLoad As Integer = 0
	Public Shared TaskTimeoutDropDown As Integer = 0
	Public Shared TaskTimeoutCamFiles As Integer = 0
	Public Shared TaskTimeoutDvrr As Integer = 0
	Public Shared TaskTimeoutTask As Integer = 0
#End Region 'Task

#Region "Ug"
	Public Shared UTbsUseLargeImagesOn As Boolean = True
#End Region 'Ug

#Region "Dir/Files"
	''' <summary>
	''' The path helpers in this region only combine ComDocsAppDir with a fixed name and never check
	''' the disk, so a path is returned even when the file or folder does not exist.
	''' </summary>
	Public Shared Function GetFileCtlFileDir() As String
		Return IO.Path.Combine(EvteVik.EvteVik.ComDocsAppDir, "CtlFileDir.xml")
	End Function
	Public Shared Function GetFileCtlFilesLayout() As String
		Return IO.Path.Combine(EvteVik.EvteVik.ComDocsAppDir, "CtlFilesLayout.xml")
	End Function
	Public Shared Function GetFileAddins() As String
		Return IO.Path.Combine(EvteVik.EvteVik.ComDocsAppDir, "Addins.xml")
	End Function
	Public Shared Function GetDirAddins() As String
		Return IO.Path.Combine(EvteVik.EvteVik.ComDocsAppDir, "Addins")
	End Function
	Public Shared Function GetFilePlugins() As String
		Return IO.Path.Combine(EvteVik.EvteVik.ComDocsAppDir, "Plugins.xml")
	End Function
	Public Shared Function GetDirPlugins() As String
		Return IO.Path.Combine(EvteVik.EvteVik.ComDocsAppDir, "Plugins")
	End Function
	''' <summary>
	''' TrimEnd removes any run of trailing spaces and backslashes before the outer Trim runs. For
	''' example, "C:\Data\ \" becomes "C:\Data" and "C:\" becomes "C:".
	''' </summary>
	Public Shared Function LastBackSlashRemove(ByVal strDir As String) As String
		Return strDir.TrimEnd(New Char() {" "c, "\"c}).Trim
	End Function
	''' <summary>
	''' Resources\Logo.bmp under the executable's folder wins over Logo.jpg. When neither exists the
	''' result is "" rather than Nothing, so callers test the length.
	''' </summary>
	Public Shared Function GetFileLogo() As String
		Dim strFile As String = ""
		strFile = EvteVik.EvteVik.PathCombine(My.Application.Info.DirectoryPath, "Resources\Logo.bmp")
		If IO.File.Exists(strFile) Then
			Return strFile
		Else
			strFile = EvteVik.EvteVik.PathCombine(My.Application.Info.DirectoryPath, "Resources\Logo.jpg")
			If IO.File.Exists(strFile) Then
				Return strFile
			Else
				Return ""
			End If
		End If
	End Function
	''' <summary>
	''' Returns "" when the icon file is missing, the same convention as GetFileLogo.
	''' </summary>
	Public Shared Function GetFileIco() As String
		Dim strFile As String = EvteVik.EvteVik.PathCombine(My.Application.Info.DirectoryPath, "Resources\camman.ico")
		If IO.File.Exists(strFile) Then
			Return strFile
		Else
			Return ""
		End If
	End Function
	''' <summary>
	''' Returns strFile unchanged when it exists or when no extensions are given; in the second case
	''' it may not exist. Otherwise it returns the first existing sibling file with one of the
	''' listed extensions, or "" when none exists. The declared type is Object, but every path
	''' returns a String.
	''' </summary>
	Public Shared Function GetFirstFileWithExt(ByVal strFile As String, ByVal strExts As String) As Object
		If IO.File.Exists(strFile) = True Or strExts.Length = 0 Then
			Return strFile
		Else
			' Each semicolon-separated entry is normalized to a leading-dot extension. For strFile
			' "C:\a\part.nc" and strExts "*.mpf;txt", the candidates are "C:\a\part.mpf" and then
			' "C:\a\part.txt".
			For Each strExt As String In strExts.Split(";"c)
				If strExt.IndexOf("*") > -1 Then strExt = strExt.Replace("*", "")
				If Not strExt.StartsWith(".") Then strExt = "." & strExt
				Dim strNew As String = IO.Path.ChangeExtension(strFile, strExt)
				If IO.File.Exists(strNew) Then Return strNew
			Next
			Return ""
		End If
	End Function
#End Region 'Dir/Files

#Region "HashTable"
	''' <summary>
	''' Returns Nothing when the file is missing. The schema is read before the data so columns and
	''' the primary key exist when rows load, and GetHashTableFromDataTable builds its keys from
	''' that primary key.
	''' </summary>
	Public Shared Function GetHashTableFromXml(ByVal strFile As String, ByVal strTableName As String) As Hashtable
		Try
			If IO.File.Exists(strFile) = False Then Return Nothing
			Dim dt As New DataTable
			If strTableName.Length > 0 Then dt.TableName = strTableName
			dt.ReadXmlSchema(strFile)
			dt.ReadXml(strFile)
			Return GetHashTableFromDataTable(dt)
		Catch ex As Exception
			' The exception is rethrown with its original stack, so failures reach the caller
			' unchanged.
			Throw
		End Try
	End Function
	''' <summary>
	''' Builds a two-level table. The outer key is the row's primary-key values joined with ";" in
	''' PrimaryKey order, and the value is an inner table of column name to cell value. Both levels
	''' compare keys case-insensitively under the current culture. For primary key (Machine, Dir)
	''' and a row "M1","Job", the outer key is "M1;Job".
	''' </summary>
	Public Shared Function GetHashTableFromDataTable(ByVal dt As DataTable) As Hashtable
		Try
			Dim ht As New Hashtable(StringComparer.CurrentCultureIgnoreCase)
			For Each dr As DataRow In dt.Rows
				Dim li As New List(Of String)
				For Each col As DataColumn In dt.PrimaryKey
					li.Add(dr(col.ColumnName).ToString)
				Next
				' A table without a primary key uses the first column's value as the key.
				If li.Count = 0 Then li.Add(dr(0).ToString)
				Dim strPkList As String = String.Join(";", li.ToArray)
				Dim htRow As Hashtable = New Hashtable(StringComparer.CurrentCultureIgnoreCase)
				For Each col As DataColumn In dt.Columns
					htRow.Add(col.ColumnName, dr(col.ColumnName))
				Next
				' Hashtable.Add throws on a duplicate key, including keys that differ only in
				' case, such as "abc" and "ABC". The exception then propagates through the
				' rethrow.
				ht.Add(strPkList, htRow)
			Next
			Return ht
		Catch ex As Exception
			Throw
		End Try
	End Function
	''' <summary>
	''' For each inner table whose "Caption" entry is blank or whitespace, the caption is looked up
	''' from Rm and falls back to the outer key itself. Inner tables without a Caption entry are
	''' left as they are, and a Nothing table is ignored. Only the inner tables are written, so
	''' enumerating the outer Keys is not disturbed. Example: TableName "LayCol" and key "Name" give
	''' the resource key "Tables_LayCol_Columns_Name_Caption" with default "Name".
	''' </summary>
	Public Shared Sub HashTableCaptionLocalize(ByRef ht As Hashtable, ByVal TableName As String)
		Try
			If ht Is Nothing Then Return
			For Each strPkList As String In ht.Keys
				Dim htRow As Hashtable = CType(ht.Item(strPkList), Hashtable)
				If htRow.ContainsKey("Caption") Then
					If htRow.Item("Caption").ToString.Trim.Length = 0 Then
						htRow.Item("Caption") = Rm.GetString("Tables_" & TableName & "_Columns_" & strPkList & "_Caption", strPkList)
					End If
				End If
			Next
		Catch ex As Exception
			Throw
		End Try
	End Sub
#End Region 'Hashtable

#Region "WinForms"
	''' <summary>
	''' Looks the form up by its Name among the open forms, so the result is Nothing when no form
	''' with that name is open.
	''' </summary>
	Public Shared Function GetMainForm() As IWin32Window
		Return My.Application.OpenForms.Item("frmMdi")
	End Function
	''' <summary>
	''' A control docked in a floating pane reports the floating container as its ParentForm.
	''' Returning the container's Owner instead gives the form the pane belongs to. A control with
	''' no ParentForm yields Nothing.
	''' </summary>
	Public Shared Function GetParentForm(ByRef uCtl As UserControl) As Form
		If TypeOf uCtl.ParentForm Is Infragistics.Win.UltraWinDock.FloatingWindowContainer Then
			Dim fwc As Infragistics.Win.UltraWinDock.FloatingWindowContainer = CType(uCtl.ParentForm, Infragistics.Win.UltraWinDock.FloatingWindowContainer)
			Return fwc.Owner
		Else
			Return uCtl.ParentForm
		End If
	End Function
#End Region 'WinForms

#Region "Plugin"
	Public Shared Function PluginCtlDir() As String
		Return EvteVik.EvteVik.AppDir
	End Function
	''' <summary>
	''' For an AsmName of "X" this returns "X.Resources".
	''' </summary>
	Public Shared Function GetResourceBaseName() As String
		Return EvteVik.EvteVik.AsmName & ".Resources"
	End Function
#End Region 'Plugin

	''' <summary>
	''' Uses the two-letter code of CurrentCulture (not CurrentUICulture). For de-DE this looks for
	''' Help\de\camman.chm under the executable's folder. The English fallback path is returned
	''' without checking that it exists.
	''' </summary>
	Public Shared Function GetChmFile() As String
		Dim strDIr As String = IO.Path.Combine(My.Application.Info.DirectoryPath, "Help")
		Dim strFile As String = IO.Path.Combine(strDIr, Threading.Thread.CurrentThread.CurrentCulture.TwoLetterISOLanguageName & "\camman.chm")
		If Not IO.File.Exists(strFile) Then strFile = IO.Path.Combine(strDIr, "en\camman.chm")
		Return strFile
	End Function
	''' <summary>
	''' Copies every string in the file-based "WinDockManager.Resources" set for culture ci into the
	''' docking component's resource customizer, key by key. The GetResourceSet call asks for no
	''' parent-culture fallback. A Nothing set leaves the customizer unchanged, and errors are shown
	''' in a message box rather than thrown, so the caller continues.
	''' </summary>
	Public Shared Sub WinDockManagerLocalize(ByVal ci As System.Globalization.CultureInfo, ByVal resourceDir As String)
		Try
			Dim customizer As Infragistics.Shared.ResourceCustomizer = Infragistics.Win.UltraWinDock.Resources.Customizer

			Dim resMgr As Resources.ResourceManager = Resources.ResourceManager.CreateFileBasedResourceManager("WinDockManager.Resources", resourceDir, Nothing)
			Dim rs As Resources.ResourceSet = resMgr.GetResourceSet(ci, False, False)
			If Not IsNothing(rs) Then
				Dim de As IDictionaryEnumerator = rs.GetEnumerator
				While de.MoveNext()
					customizer.SetCustomizedString(de.Key, de.Value.ToString)
				End While
				' Closing the set releases the resource file once every entry has been copied.
				rs.Close()
			End If
		Catch ex As Exception
			MsgBox(ex.Message & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical)
		End Try
	End Sub
	''' <summary>
	''' Same steps as WinDockManagerLocalize, reading "WinGrid.Resources" into the grid component's
	''' customizer.
	''' </summary>
	Public Shared Sub WinGridLocalize(ByVal ci As System.Globalization.CultureInfo, ByVal resourceDir As String)
		Try
			Dim customizer As Infragistics.Shared.ResourceCustomizer = Infragistics.Win.UltraWinGrid.Resources.Customizer

			Dim resMgr As Resources.ResourceManager = Resources.ResourceManager.CreateFileBasedResourceManager("WinGrid.Resources", resourceDir, Nothing)
			Dim rs As Resources.ResourceSet = resMgr.GetResourceSet(ci, False, False)
			If Not IsNothing(rs) Then
				Dim de As IDictionaryEnumerator = rs.GetEnumerator
				While de.MoveNext()
					customizer.SetCustomizedString(de.Key, de.Value.ToString)
				End While
				rs.Close()
			End If
		Catch ex As Exception
			MsgBox(ex.Message & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical)
		End Try
	End Sub
	''' <summary>
	''' Same steps as WinDockManagerLocalize, reading "WinTabbedMdi.Resources" into the tabbed-MDI
	''' component's customizer.
	''' </summary>
	Public Shared Sub WinTabbedMdiLocalize(ByVal ci As System.Globalization.CultureInfo, ByVal resourceDir As String)
		Try
			Dim customizer As Infragistics.Shared.ResourceCustomizer = Infragistics.Win.UltraWinTabbedMdi.Resources.Customizer

			Dim resMgr As Resources.ResourceManager = Resources.ResourceManager.CreateFileBasedResourceManager("WinTabbedMdi.Resources", resourceDir, Nothing)
			Dim rs As Resources.ResourceSet = resMgr.GetResourceSet(ci, False, False)
			If Not IsNothing(rs) Then
				Dim de As IDictionaryEnumerator = rs.GetEnumerator
				While de.MoveNext()
					customizer.SetCustomizedString(de.Key, de.Value.ToString)
				End While
				rs.Close()
			End If
		Catch ex As Exception
			MsgBox(ex.Message & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical)
		End Try
	End Sub
	''' <summary>
	''' Same steps as WinDockManagerLocalize, reading "WinToolbarsManager.Resources" into the
	''' toolbars component's customizer.
	''' </summary>
	Public Shared Sub WinToolbarsManagerLocalize(ByVal ci As System.Globalization.CultureInfo, ByVal resourceDir As String)
		Try
			Dim customizer As Infragistics.Shared.ResourceCustomizer = Infragistics.Win.UltraWinToolbars.Resources.Customizer

			Dim resMgr As Resources.ResourceManager = Resources.ResourceManager.CreateFileBasedResourceManager("WinToolbarsManager.Resources", resourceDir, Nothing)
			Dim rs As Resources.ResourceSet = resMgr.GetResourceSet(ci, False, False)
			If Not IsNothing(rs) Then
				Dim de As IDictionaryEnumerator = rs.GetEnumerator
				While de.MoveNext()
					customizer.SetCustomizedString(de.Key, de.Value.ToString)
				End While
				rs.Close()
			End If
		Catch ex As Exception
			MsgBox(ex.Message & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical)
		End Try
	End Sub
	''' <summary>
	''' Same steps as WinDockManagerLocalize, reading "Win.Resources" into the base library's
	''' customizer.
	''' </summary>
	Public Shared Sub WinLocalize(ByVal ci As System.Globalization.CultureInfo, ByVal resourceDir As String)
		Try
			Dim customizer As Infragistics.Shared.ResourceCustomizer = Infragistics.Win.Resources.Customizer

			Dim resMgr As Resources.ResourceManager = Resources.ResourceManager.CreateFileBasedResourceManager("Win.Resources", resourceDir, Nothing)
			Dim rs As Resources.ResourceSet = resMgr.GetResourceSet(ci, False, False)
			If Not IsNothing(rs) Then
				Dim de As IDictionaryEnumerator = rs.GetEnumerator
				While de.MoveNext()
					customizer.SetCustomizedString(de.Key, de.Value.ToString)
				End While
				rs.Close()
			End If
		Catch ex As Exception
			MsgBox(ex.Message & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical)
		End Try
	End Sub
	''' <summary>
	''' Picks the demo or standard database file, creates it when absent, then builds a connection
	''' object from the properties read for that file. The result is Nothing when the file is still
	''' missing, when the object does not initialize, or when an exception occurs. bolMsg controls
	''' only the missing-file messages; exceptions are always shown.
	''' </summary>
	Public Shared Function GetDcDefault(ByVal bolMsg As Boolean, ByVal bolDemo As Boolean) As BrariTro.BrariTroCls
		Try
			Dim strDbStd As String = Nothing 'Path and FileName
			Dim strDcProvider As String = Nothing
			Dim strDcCnnStrKey As String = Nothing
			Dim strDcDesc As String = Nothing
			If bolDemo Then
				strDbStd = EvteVik.EvteVik.DbDemo
				If IO.File.Exists(strDbStd) = False Then clsAccdb.CreateDb(strDbStd)
			Else
				strDbStd = EvteVik.EvteVik.DbStd
				If IO.File.Exists(strDbStd) = False Then clsAccdb.CreateDb(strDbStd)
			End If
			' The provider, connection key and description variables get no other assignment here,
			' so the values passed to the BrariTroCls constructor come from this call.
			BrariTro.BrariTroGlobal.GetDcProperties(strDbStd, strDcProvider, strDcCnnStrKey, strDcDesc)
			' This second existence check catches the case where CreateDb did not produce the
			' file.
			If IO.File.Exists(strDbStd) = False Then
				If bolDemo Then
					' The {0} in the message text is filled with the database path.
					If bolMsg Then MelneNor.MyMsgBox.Show(Rm.GetString("Msg_DbDemoIsMissing", "Die DEMO-Datenbank: '{0}' fehlt", strDbStd), MsgBoxStyle.Information, Rm.GetString("Msg_Info", "Information"))
				Else
					If bolMsg Then MelneNor.MyMsgBox.Show(Rm.GetString("Msg_DbStdIsMissing", "Die Standard-Datenbank: '{0}' fehlt", strDbStd), MsgBoxStyle.Information, Rm.GetString("Msg_Info", "Information"))
				End If
				Return Nothing
			Else
				Dim dcStd As New BrariTro.BrariTroCls(strDcCnnStrKey, strDcProvider, strDcDesc)
				' A connection object that failed to initialize is discarded, so callers see the
				' same Nothing as for a missing file.
				If dcStd.IsInit Then
					Return dcStd
				Else
					Return Nothing
				End If
			End If
		Catch ex As Exception
			' The full exception text is shown even when bolMsg is False.
			MsgBox(ex.ToString, MsgBoxStyle.Critical)
			Return Nothing
		End Try
	End Function

#Region "DataSets"
	Private Shared _objDsNcData As JalleLia.DsNcData = Nothing
	''' <summary>
	''' The instance is created on the first read, and every later read returns that same instance.
	''' </summary>
	Public Shared ReadOnly Property DsNcData() As JalleLia.DsNcData
		Get
			If IsNothing(_objDsNcData) Then _objDsNcData = New JalleLia.DsNcData
			Return _objDsNcData
		End Get
	End Property
	Private Shared _dsLayCols As JalleLia.DsLayCols = Nothing
	''' <summary>
	''' The setter and getter both keep _intCharacterCasingCount equal to the number of LayCol rows
	''' whose CharacterCasing is non-zero. For rows with CharacterCasing 0, 1 and 2 the count is 2.
	''' Assigning Nothing resets the count to 0, and the next read builds and localizes a fresh set.
	''' </summary>
	Public Shared Property DsLayCols() As JalleLia.DsLayCols
		Set(ByVal value As JalleLia.DsLayCols)
			_dsLayCols = value
			If IsNothing(_dsLayCols) Then
				_intCharacterCasingCount = 0
			Else
				_intCharacterCasingCount = _dsLayCols.Tables.Item("LayCol").Compute("count(CharacterCasing)", "CharacterCasing<>0")
			End If
		End Set
		Get
			If IsNothing(_dsLayCols) Then
				_dsLayCols = New JalleLia.DsLayCols
				_dsLayCols.DataLoadLocalize()
				_intCharacterCasingCount = _dsLayCols.Tables.Item("LayCol").Compute("count(CharacterCasing)", "CharacterCasing<>0")
			End If
			Return _dsLayCols
		End Get
	End Property
	''' <summary>
	''' Written only through DsLayCols, so it stays 0 until that property has been read or assigned.
	''' </summary>
	Private Shared _intCharacterCasingCount As Integer
	Public Shared ReadOnly Property CharacterCasingCount() As Integer
		Get
			Return _intCharacterCasingCount
		End Get
	End Property
	''' <summary>
	''' The count is checked before DsLayCols is touched, so when it is 0 the layout set is not
	''' built and v is returned unchanged. Otherwise the LayCol row is found by primary key k, and
	''' its CharacterCasing value selects lower or upper case. For a row set to Upper, "ab1" becomes
	''' "AB1". Normal casing or an unknown key leaves v as it is.
	''' </summary>
	Public Shared Function GetStrCharacterCasing(ByVal k As String, ByVal v As String) As String
		If CharacterCasingCount > 0 Then
			Dim dr As DataRow = DsLayCols.Tables.Item("LayCol").Rows.Find(k)
			If Not IsNothing(dr) Then
				Select Case CType(dr("CharacterCasing"), CharacterCasing)
					Case CharacterCasing.Lower
						v = v.ToLower
					Case CharacterCasing.Upper
						v = v.ToUpper
				End Select
			End If
		End If
		Return v
	End Function
	''' <summary>
	''' Returns the trimmed Caption when it is non-blank and k otherwise. A DBNull caption, a
	''' missing row or any exception also gives k. For example, a Caption of "  Name " returns
	''' "Name".
	''' </summary>
	Public Shared Function GetLayColCaption(ByVal k As String) As String
		Dim strV As String = k
		Try
			Dim dr As DataRow = DsLayCols.Tables.Item("LayCol").Rows.Find(k)
			If Not IsNothing(dr) Then
				If dr("Caption").ToString.Trim.Length > 0 Then
					strV = dr("Caption").ToString.Trim
				End If
			End If
		Catch ex As Exception
		End Try
		Return strV
	End Function
	Private Shared _dsNcDataMachine As JalleLia.DsNcData = Nothing
	''' <summary>
	''' Reading while the field is Nothing triggers DsNcDataMachineRefresh. Assigning Nothing
	''' therefore forces a reload from the database on the next read.
	''' </summary>
	Public Shared Property DsNcDataMachine() As JalleLia.DsNcData
		Set(ByVal value As JalleLia.DsNcData)
			_dsNcDataMachine = value
		End Set
		Get
			If IsNothing(_dsNcDataMachine) Then DsNcDataMachineRefresh()
			Return _dsNcDataMachine
		End Get
	End Property
	''' <summary>
	''' Replaces the cached machine set. It loads the MACHINE table over a connection built from
	''' StA("DcCnn"), runs the five Fill calls with the connection key, and finally accepts changes
	''' so every loaded row is Unchanged before LoadDataRows merges it.
	''' </summary>
	Public Shared Sub DsNcDataMachineRefresh()
		_dsNcDataMachine = New JalleLia.DsNcData
		Dim dc As New BrariTro.BrariTroCls(StA("DcCnn"))
		dc.Init()
		' This is the only place _DataCnnKey is set, so DataCnnKey stays empty until the first
		' refresh.
		_DataCnnKey = dc.DataCnnKey

		'Insert Machine
		Dim cnn As Common.DbConnection = dc.Pf.CreateConnection
		cnn.ConnectionString = dc.CnnStr
		If cnn.State = ConnectionState.Closed Then cnn.Open()
		' The column list comes from the data set's own MACHINE schema, so the SELECT returns only
		' the columns the "Machine" table holds. Table lookup by name ignores case when only one
		' table matches.
		Dim strCols As String = _dsNcDataMachine.GetStrDataColumns("MACHINE", "")
		Dim strSql As String = "SELECT " & strCols & " FROM MACHINE"
		Dim cmd As Common.DbCommand = cnn.CreateCommand
		cmd.CommandText = strSql
		cmd.Connection = cnn
		Dim reader As Common.DbDataReader = cmd.ExecuteReader
		_dsNcDataMachine.Tables.Item("Machine").Load(reader)
		reader.Close()
		If cnn.State = ConnectionState.Open Then cnn.Close()

		' The Fill calls receive only the connection key, not this connection, and they run after
		' it has been closed.
		_dsNcDataMachine.FillMachineLocal(dc.DataCnnKey)
		_dsNcDataMachine.FillMachineLocalDnc(dc.DataCnnKey)
		_dsNcDataMachine.FillMachineDirJob(dc.DataCnnKey)
		_dsNcDataMachine.FillMachineDirNc(dc.DataCnnKey)
		_dsNcDataMachine.FillMachineDirOpt(dc.DataCnnKey)
		_dsNcDataMachine.AcceptChanges()
	End Sub
	Private Shared _DataCnnKey As String = String.Empty
	Public Shared ReadOnly Property DataCnnKey() As String
		Get
			Return _DataCnnKey
		End Get
	End Property
	''' <summary>
	''' Holds the filenames waiting for LoadDataRows. Contains uses case-sensitive string equality,
	''' so "A.nc" and "a.nc" are both kept.
	''' </summary>
	Private Shared _ListLoadDataRows As New List(Of String)
	Public Shared Sub LoadDataRowsClear()
		_ListLoadDataRows.Clear()
	End Sub
	Public Shared Sub LoadDataRowsAdd(ByVal item As String)
		If _ListLoadDataRows.Contains(item) = False Then _ListLoadDataRows.Add(item)
	End Sub
	''' <summary>
	''' Reloads the NCDATA rows for the queued filenames and pushes them into whichever data forms
	''' are open. The steps are: find the forms, show a wait cursor, fill a working set in a
	''' background task with progress, route each row to its forms, refresh the forms showing a
	''' queued file, then clear the queue. Errors inside the load are shown, and the refresh,
	''' clearing and cursor reset still run afterwards.
	''' </summary>
	Public Shared Sub LoadDataRows(ByVal owner As Form)
		Try
			If _ListLoadDataRows.Count = 0 Then Return
			' With one open form or none, no data form can be open, so there is nothing to update.
			If Application.OpenForms.Count <= 1 Then Return

			Dim dataform As frmData = Nothing
			Dim dataformAsm As frmData = Nothing
			Dim dataformElc As frmData = Nothing
			Dim dataformOrd As frmData = Nothing
			Dim dataformPrg As frmData = Nothing
			Dim dataformPrt As frmData = Nothing
			Dim dataformSht As frmData = Nothing

			' Forms are matched by their Name through late binding on Object. Forms with other
			' names are ignored, and when two forms share a name the last one found wins.
			For Each f As Object In Application.OpenForms
				If f.name = "frmMdi" Then
					Dim frm As frmMdi = CType(f, frmMdi)
				ElseIf f.name = "frmData_All" Then
					dataform = CType(f, frmData)
				ElseIf f.name = "frmData_Asm" Then
					dataformAsm = CType(f, frmData)
				ElseIf f.name = "frmData_Elc" Then
					dataformElc = CType(f, frmData)
				ElseIf f.name = "frmData_Ord" Then
					dataformOrd = CType(f, frmData)
				ElseIf f.name = "frmData_Prg" Then
					dataformPrg = CType(f, frmData)
				ElseIf f.name = "frmData_Prt" Then
					dataformPrt = CType(f, frmData)
				ElseIf f.name = "frmData_Sht" Then
					dataformSht = CType(f, frmData)
				End If
			Next
			If dataform IsNot Nothing Then dataform.UseWaitCursor = True
			If dataformAsm IsNot Nothing Then dataformAsm.UseWaitCursor = True
			If dataformElc IsNot Nothing Then dataformElc.UseWaitCursor = True
			If dataformOrd IsNot Nothing Then dataformOrd.UseWaitCursor = True
			If dataformPrg IsNot Nothing Then dataformPrg.UseWaitCursor = True
			If dataformPrt IsNot Nothing Then dataformPrt.UseWaitCursor = True
			If dataformSht IsNot Nothing Then dataformSht.UseWaitCursor = True
			Try
				' The working set starts as a copy of the cached machine data with changes
				' accepted, before the NcData rows are added to it.
				Dim dsL As New JalleLia.DsNcData
				dsL.Merge(DsNcDataMachine)
				dsL.AcceptChanges()
				Dim dc As New BrariTro.BrariTroCls(StA("DcCnn"))
				dc.Init()
				'Get RowCount
				Dim cnn As Common.DbConnection = dc.Pf.CreateConnection
				cnn.ConnectionString = dc.CnnStr
				If cnn.State = ConnectionState.Closed Then cnn.Open()
				Dim lngRowCount As Integer = 0
				Dim cmd As Common.DbCommand = cnn.CreateCommand
				cmd.CommandText = "SELECT COUNT(*) FROM NCDATA"
				Dim cmdData As Common.DbCommand = cnn.CreateCommand
				cmdData.CommandText = "SELECT " & dsL.GetStrDataColumns("NCDATA", "") & " FROM NCDATA"
				Dim intIndex As Integer = 0
				Dim _ListDbParameterName As New List(Of String)
				' Each queued file gets a numbered parameter, @P1, @P2 and so on, added to both
				' commands under the same name. Two parameter objects are created because one
				' DbParameter cannot belong to two commands' collections. For the queue
				' {"a.nc","b.nc"} the filter becomes " WHERE FILENAME IN(@P1, @P2)".
				For Each _FileName As String In _ListLoadDataRows
					intIndex += 1
					_ListDbParameterName.Add("@P" & intIndex.ToString)
					cmd.Parameters.Add(BrariTro.clsDbPf.CreateParameter(dc.Pf, _ListDbParameterName(_ListDbParameterName.Count - 1), Data.DbType.String, 225, _FileName))
					cmdData.Parameters.Add(BrariTro.clsDbPf.CreateParameter(dc.Pf, _ListDbParameterName(_ListDbParameterName.Count - 1), Data.DbType.String, 225, _FileName))
				Next
				Dim strWhere As String = " WHERE FILENAME IN(" & String.Join(", ", _ListDbParameterName.ToArray) & ")"
				cmd.CommandText &= strWhere
				cmd.Connection = cnn
				BrariTro.clsDbPf.CommandFix(cmd)
				' The row count for the same filter becomes the task's ProgressMax, so progress
				' covers exactly the rows the adapter will fill.
				lngRowCount = Val(cmd.ExecuteScalar)
				Dim da As Common.DbDataAdapter = dc.Pf.CreateDataAdapter()
				cmdData.CommandText &= strWhere
				cmdData.Connection = cnn
				BrariTro.clsDbPf.CommandFix(cmdData)
				da.SelectCommand = cmdData

				Dim T As New SolmeFen.MyTask(owner, SolmeFen.MyTask.enumMyTask.mtForm, Rm.GetString("msg_NstRun", "Nest run"))
				' The adapter fill runs as one task owned by the dialog task runner. It uses
				' TaskTimeoutDvrr as its timeout, and any collected error text is shown
				' afterwards.
				Dim intTaskId As Integer = T.TaskAdd(New Threading.Tasks.Task(Sub() SolmeFen.MyTask.DataAdapterFill(T, da, dsL.Tables.Item("NcData"))))
				T.Item(intTaskId).ProgressMax = lngRowCount
				T.Run(owner, clsGlobal.TaskTimeoutDvrr)
				If T.ErrMsg.Length Then MelneNor.MyMsgBox.Show(T.ErrMsg, MsgBoxStyle.Critical)
				T = Nothing
				' The connection is closed once the fill has run. The rows are routed from the
				' working set only, with no further database access.
				If cnn.State = ConnectionState.Open Then cnn.Close()

				Dim Type As JalleLia.enumCamDataType
				For Each dr As DataRow In dsL.Tables.Item("NcData").Rows
					If Not IsDBNull(dr.Item("DataType")) Then
						Type = CType(dr.Item("DataType"), JalleLia.enumCamDataType)
					End If
					' The ElseIf chain sends each row to at most one per-type form, and every row
					' also goes to the all-types form. LoadDataRow with True updates an existing
					' row with the same primary key or adds a new one, leaving it Unchanged. A Prt
					' row, for example, lands in frmData_Prt and frmData_All.
					If Type = JalleLia.enumCamDataType.Asm AndAlso dataformAsm IsNot Nothing Then
						dataformAsm.objDs.Tables.Item("NCDATA").LoadDataRow(dr.ItemArray, True)
					ElseIf Type = JalleLia.enumCamDataType.Elc AndAlso dataformElc IsNot Nothing Then
						dataformElc.objDs.Tables.Item("NCDATA").LoadDataRow(dr.ItemArray, True)
					ElseIf Type = JalleLia.enumCamDataType.Ord AndAlso dataformOrd IsNot Nothing Then
						dataformOrd.objDs.Tables.Item("NCDATA").LoadDataRow(dr.ItemArray, True)
					ElseIf Type = JalleLia.enumCamDataType.Prg AndAlso dataformPrg IsNot Nothing Then
						dataformPrg.objDs.Tables.Item("NCDATA").LoadDataRow(dr.ItemArray, True)
					ElseIf Type = JalleLia.enumCamDataType.Prt AndAlso dataformPrt IsNot Nothing Then
						dataformPrt.objDs.Tables.Item("NCDATA").LoadDataRow(dr.ItemArray, True)
					ElseIf Type = JalleLia.enumCamDataType.Sht AndAlso dataformSht IsNot Nothing Then
						dataformSht.objDs.Tables.Item("NCDATA").LoadDataRow(dr.ItemArray, True)
					End If
					If dataform IsNot Nothing Then
						dataform.objDs.Tables.Item("NCDATA").LoadDataRow(dr.ItemArray, True)
					End If
				Next
			Catch ex As Exception
				MsgBox(ex.Message, MsgBoxStyle.Critical)
			End Try

			' Only forms whose current file is in the queue are refreshed, compared
			' case-sensitively.
			If dataform IsNot Nothing AndAlso _ListLoadDataRows.Contains(dataform.FilenameGet) Then dataform.DataRefresh()
			If dataformAsm IsNot Nothing AndAlso _ListLoadDataRows.Contains(dataformAsm.FilenameGet) Then dataformAsm.DataRefresh()
			If dataformElc IsNot Nothing AndAlso _ListLoadDataRows.Contains(dataformElc.FilenameGet) Then dataformElc.DataRefresh()
			If dataformOrd IsNot Nothing AndAlso _ListLoadDataRows.Contains(dataformOrd.FilenameGet) Then dataformOrd.DataRefresh()
			If dataformPrg IsNot Nothing AndAlso _ListLoadDataRows.Contains(dataformPrg.FilenameGet) Then dataformPrg.DataRefresh()
			If dataformPrt IsNot Nothing AndAlso _ListLoadDataRows.Contains(dataformPrt.FilenameGet) Then dataformPrt.DataRefresh()
			If dataformSht IsNot Nothing AndAlso _ListLoadDataRows.Contains(dataformSht.FilenameGet) Then dataformSht.DataRefresh()

			For Each strFilename As String In _ListLoadDataRows
			Next
			' The queue is emptied after every run, including runs whose load failed, so the next
			' call starts fresh.
			clsGlobal.LoadDataRowsClear()
			If dataform IsNot Nothing Then dataform.UseWaitCursor = False
			If dataformAsm IsNot Nothing Then dataformAsm.UseWaitCursor = False
			If dataformElc IsNot Nothing Then dataformElc.UseWaitCursor = False
			If dataformOrd IsNot Nothing Then dataformOrd.UseWaitCursor = False
			If dataformPrg IsNot Nothing Then dataformPrg.UseWaitCursor = False
			If dataformPrt IsNot Nothing Then dataformPrt.UseWaitCursor = False
			If dataformSht IsNot Nothing Then dataformSht.UseWaitCursor = False
		Catch ex As Exception
			MsgBox(ex.Message, MsgBoxStyle.Critical)
		End Try
	End Sub
#End Region 'DataSets

	''' <summary>
	''' Treats Nothing and DBNull alike. NZ(DBNull.Value, 0) returns 0, but NZ("", 0) returns ""
	''' because an empty string is neither.
	''' </summary>
	Public Shared Function NZ(ByVal Value As Object, ByVal DefaultValue As Object) As Object

		'If the Value is null then
		If Value Is Nothing Then

			'Return the DefaultValue
			NZ = DefaultValue

			'If the Value is DBNull.Value
		ElseIf IsDBNull(Value) Then

			'Return the DefaultValue
			NZ = DefaultValue

		Else

			'Return the Value
			NZ = Value

		End If

	End Function
	''' <summary>
	''' Nothing and whitespace-only strings become DBNull. Any other string is returned untrimmed,
	''' so " a " stays " a ".
	''' </summary>
	Public Shared Function GetStrDbValue(ByVal Value As String) As Object
		If Value Is Nothing Then
			Return DBNull.Value
		ElseIf Value.Trim.Length = 0 Then
			Return DBNull.Value
		Else
			Return Value
		End If
	End Function


#Region "CheckDir... Check Path, FileName, ..."
	''' <summary>
	''' Returns "" for empty input or an existing directory. After resolving placeholders, a path
	''' that changes when invalid characters are replaced (compared without case) gets a "!" line
	''' with the original and a marker line with the cleaned form. If a "$(" placeholder is left,
	''' only the part before the last backslash ahead of it is checked, so "C:\Jobs\$(Order)\nc"
	''' checks "C:\Jobs". A missing directory adds a "?" line.
	''' </summary>
	Public Shared Function CheckDir(ByVal sDir As String) As String
		Dim strReturn As New System.Text.StringBuilder
		If sDir.Length > 0 Then
			Dim intDriveStatus As Integer = 0
			Dim bolDirOk As Boolean = False
			Dim sDir2 As String = EvteVik.EvteVik.PathReplacePlaceholder(sDir)
			Dim sDir3 As String = EvteVik.EvteVik.ReplacePathInvalidChars(sDir2)
			If Not sDir2.ToLower = sDir3.ToLower Then
				strReturn.AppendLine("! """ & sDir2 & """")
				strReturn.AppendLine(Char.ConvertFromUtf32(8800) & " """ & sDir3 & """")
			End If

			Dim intIndexOf As Integer = -1
			intIndexOf = sDir2.IndexOf("$(")
			Dim intLastIndexOf As Integer = -1
			' When "$(" has no backslash before it, the search returns -1 and the whole path,
			' placeholder included, is checked.
			If intIndexOf > -1 Then intLastIndexOf = sDir2.LastIndexOf("\", intIndexOf)
			If intLastIndexOf > -1 Then
				bolDirOk = EvteVik.EvteVik.DirectoryExists(sDir2.Substring(0, intLastIndexOf), intDriveStatus)
			Else
				bolDirOk = EvteVik.EvteVik.DirectoryExists(sDir2, intDriveStatus)
			End If
			If Not bolDirOk Then
				strReturn.AppendLine("? """ & sDir2 & """")
			End If
		End If
		' Trimming LF and then CR removes the line break left by the last AppendLine, so "x" plus
		' CRLF becomes "x".
		Return strReturn.ToString.TrimEnd(ChrW(10)).TrimEnd(ChrW(13))
	End Function
	''' <summary>
	''' Same as CheckDir, except that existence is checked only for paths that start with "\\" or
	''' contain ":". A relative subfolder such as "nc\out" gets only the invalid-character check.
	''' </summary>
	Public Shared Function CheckDirSub(ByVal sDir As String) As String
		Dim strReturn As New System.Text.StringBuilder
		If sDir.Length > 0 Then
			Dim intDriveStatus As Integer = 0
			Dim bolDirOk As Boolean = False
			Dim sDir2 As String = EvteVik.EvteVik.PathReplacePlaceholder(sDir)
			Dim sDir3 As String = EvteVik.EvteVik.ReplacePathInvalidChars(sDir2)
			If Not sDir2.ToLower = sDir3.ToLower Then
				strReturn.AppendLine("! """ & sDir2 & """")
				strReturn.AppendLine(Char.ConvertFromUtf32(8800) & " """ & sDir3 & """")
			End If

			If sDir2.Trim.StartsWith("\\") Or sDir2.IndexOf(":") > -1 Then
				Dim intIndexOf As Integer = -1
				intIndexOf = sDir2.IndexOf("$(")
				Dim intLastIndexOf As Integer = -1
				If intIndexOf > -1 Then intLastIndexOf = sDir2.LastIndexOf("\", intIndexOf)
				If intLastIndexOf > -1 Then
					bolDirOk = EvteVik.EvteVik.DirectoryExists(sDir2.Substring(0, intLastIndexOf), intDriveStatus)
				Else
					bolDirOk = EvteVik.EvteVik.DirectoryExists(sDir2, intDriveStatus)
				End If
				If Not bolDirOk Then
					strReturn.AppendLine("? """ & sDir2 & """")
				End If
			End If
		End If
		Return strReturn.ToString.TrimEnd(ChrW(10)).TrimEnd(ChrW(13))
	End Function
	''' <summary>
	''' Runs the same invalid-character check as CheckDir. Existence is tested only when no "$("
	''' placeholder remains; otherwise bolFileExists stays False, so a path like "C:\x\$(Name).nc"
	''' always gets a "?" line.
	''' </summary>
	Public Shared Function CheckFile(ByVal sFile As String) As String
		Dim strReturn As New System.Text.StringBuilder
		If sFile.Length > 0 Then
			Dim bolFileExists As Boolean = False
			Dim strFile As String = EvteVik.EvteVik.PathReplacePlaceholder(sFile)
			Dim sFile3 As String = EvteVik.EvteVik.ReplacePathInvalidChars(strFile)
			If Not strFile.ToLower = sFile3.ToLower Then
				strReturn.AppendLine("! """ & strFile & """")
				strReturn.AppendLine(Char.ConvertFromUtf32(8800) & " """ & sFile3 & """")
			End If

			If strFile.IndexOf("$(") = -1 Then bolFileExists = EvteVik.EvteVik.FileExists(strFile, 0)
			If Not bolFileExists Then
				strReturn.AppendLine("? """ & strFile & """")
			End If
		End If
		Return strReturn.ToString.TrimEnd(ChrW(10)).TrimEnd(ChrW(13))
	End Function
	''' <summary>
	''' Only the invalid-character check applies here; extensions are never looked up on disk.
	''' </summary>
	Public Shared Function CheckExtention(ByVal sExt As String) As String
		Dim strReturn As New System.Text.StringBuilder
		If sExt.Length > 0 Then
			Dim strExt As String = sExt
			Dim strExt3 As String = EvteVik.EvteVik.ReplacePathInvalidChars(strExt)
			If Not strExt.ToLower = strExt3.ToLower Then
				strReturn.AppendLine("! """ & strExt & """")
				strReturn.AppendLine(Char.ConvertFromUtf32(8800) & " """ & strExt3 & """")
			End If
		End If
		Return strReturn.ToString.TrimEnd(ChrW(10)).TrimEnd(ChrW(13))
	End Function
	''' <summary>
	''' Splits the program call into parameters and checks the "filename" entry as a file. When that
	''' file is the special call type, it also checks "-a" and "-d" as directories and "-s" as a
	''' file, writing the switch name on its own line before each failing result. StringDictionary
	''' stores keys in lower case, so a switch written "-A" still matches "-a".
	''' </summary>
	Public Shared Function CheckPrg(ByVal sPrg As String) As String
		Dim strReturn As New System.Text.StringBuilder
		If sPrg.Length > 0 Then
			' store parameters in stringdictionary
			Dim sdPrgCall As Specialized.StringDictionary = clsPeps.GetPrgCallDic(EvteVik.EvteVik.PathReplacePlaceholder(sPrg))
			If sdPrgCall.ContainsKey("filename") Then
				Dim strCheck As String = CheckFile(sdPrgCall.Item("filename"))
				If strCheck.Length > 0 Then strReturn.AppendLine(strCheck)
				'Check if it's a peps call
				If clsPeps.IsPepsCall(sdPrgCall.Item("filename")) Then
					Dim strKey As String = "-a"
					If sdPrgCall.ContainsKey(strKey) Then
						strCheck = CheckDir(sdPrgCall.Item(strKey))
						If strCheck.Length > 0 Then
							strReturn.AppendLine(strKey)
							strReturn.AppendLine(strCheck)
						End If
					End If
					strKey = "-d"
					If sdPrgCall.ContainsKey(strKey) Then
						strCheck = CheckDir(sdPrgCall.Item(strKey))
						If strCheck.Length > 0 Then
							strReturn.AppendLine(strKey)
							strReturn.AppendLine(strCheck)
						End If
					End If
					strKey = "-s"
					If sdPrgCall.ContainsKey(strKey) Then
						strCheck = CheckFile(sdPrgCall.Item(strKey))
						If strCheck.Length > 0 Then
							strReturn.AppendLine(strKey)
							strReturn.AppendLine(strCheck)
						End If
					End If
				End If
			End If
		End If
		Return strReturn.ToString.TrimEnd(ChrW(10)).TrimEnd(ChrW(13))
	End Function
#End Region 'CheckDir... Check Path, FileName, ...

	''' <summary>
	''' The value is exposed as a String but stored as an Integer, with -1 meaning not yet loaded.
	''' The getter loads it from StA, defaulting to 0, once StA is set; until then it returns "-1".
	''' The setter uses CInt, so a non-numeric string throws, and assigning "-1" forces a reload on
	''' the next read.
	''' </summary>
	Private Shared _FontSize As Integer = -1
	Public Shared Property FontSize() As String
		Set(ByVal value As String)
			_FontSize = CInt(value)
		End Set
		Get
			If _FontSize = -1 Then
				If Not IsNothing(StA) Then _FontSize = StA("UgAppearancFontDataSizeInPoints", 0)
			End If
			Return _FontSize
		End Get
	End Property
	''' <summary>
	''' delete rows with nothing in parent
	''' </summary>
	''' <param name="ds"></param>
	''' <remarks></remarks>
	Public Shared Sub DsConstraintExceptionClear(ByRef ds As DataSet)
		' The first AcceptChanges commits pending changes, so every remaining row is Unchanged and
		' Delete only marks a row. Without it, Delete on an Added row would remove it at once.
		Try
			ds.AcceptChanges()
			For Each dr As DataRelation In ds.Relations
				Dim dtChild As DataTable = dr.ChildTable
				' Walking backwards keeps the indexes valid whether Delete marks a row or removes
				' it.
				For intRow As Integer = dtChild.Rows.Count - 1 To 0 Step -1
					Dim drRemove As DataRow = dtChild.Rows(intRow)
					' Rows already marked Deleted are skipped because reading their parent row
					' would fail on a deleted row's current values.
					If drRemove.RowState <> DataRowState.Deleted Then
						If drRemove.GetParentRow(dr.RelationName) Is Nothing Then drRemove.Delete()
					End If
				Next
			Next
			' The second AcceptChanges physically removes the orphan rows marked above. Any error
			' is shown in a message box instead of being thrown.
			ds.AcceptChanges()
		Catch ex As Exception
			MsgBox(ex.ToString, MsgBoxStyle.Critical)
		End Try
	End Sub
End Class
