' Shows the files of a CamFiles object in a Windows Forms control, either as an UltraTree or as an
' UltraListView; the ViewMode setter keeps only one of the two docked and visible. The constructor
' builds a cache of fallback bitmaps, sets up both views and reads display settings through
' clsGlobal.StA. Assigning CamFiles stops the file system watchers, drops the cached data set,
' reloads through DataLoad and then restarts the watchers, so that no watcher event runs while the
' data is being swapped. The selection properties read the integer Tag on each node or item to
' decide what counts: Tag 3 and Tag 4 entries can be returned as files. List item keys are turned
' into paths with ListViewKeyToFile, while tree node keys are used as paths directly.
#Region ".........................Imports.........................."
Imports System.IO
Imports System.IO.Compression
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinTree
Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win.UltraWinListView
Imports MelneNor
Imports MelneNorResources
Imports JalleLia
Imports MelneNorSettings
Imports MelneNorSerializable
Imports EvteVik
Imports GalbeVex
Imports SolmeFen
Imports System.Linq
Imports System.Runtime.CompilerServices
Imports System.Globalization
#End Region ' Imports

Partial Public Class ctlFiles
    Inherits System.Windows.Forms.UserControl

#Region ".........................Declarations.........................."
    'global declarations----------------------------------------------------------------
    '  moduleinterne variable-------------------------------------------------------------------------------------------------------------
    Private _ParentForm As String = ""
    Private _DisplayMode As Integer = 0

    ''' <summary>
    ''' These defaults hold only until New, which overwrites each of them with clsGlobal.StA using
    ''' the same value as its fallback.
    ''' </summary>
    Private _FileSearchThumbsBbShow As Boolean = False
    Private _FileSearchErrorShow As Boolean = False
    Private _FileSearchBackColorFilesExist As Color = Color.Empty
    Private _FileSearchBackColorNoFilesExist As Color = Color.Empty
    Private _FileSystemWatcherInternalBufferSize As Integer = 8192

    Private _FilenamePrefix As String = String.Empty
    Private _FilenamePrefixTmp As String = String.Empty
    Private _FileSearchDoubleClickShellExecuteMode As Boolean = True

    Public Event RowUpdate2 As RowUpdate2EventHandler

#Region ".........................................FileSystemWatcher........................................."
    ''' <summary>
    ''' One watcher for each folder of CamFiles (DirJob, DirNc, DirOpt); the CamFiles setter stops
    ''' them before replacing the data and starts them again after DataLoad.
    ''' </summary>
    Private WithEvents _fwJob As IO.FileSystemWatcher = Nothing
    Private WithEvents _fwNc As IO.FileSystemWatcher = Nothing
    Private WithEvents _fwOpt As IO.FileSystemWatcher = Nothing
#End Region ' FileSystemWatcher

    Private _FilesFilterVisible As Boolean = False
    Private _ViewMode As EnumViewMode = EnumViewMode.evmTreeView
    Private _NodeExpandMode As EnumNodeExpandMode = EnumNodeExpandMode.enmCollapse

#End Region 'Declarations

#Region ".........................Properties.........................."

    Private _TreeMode As Integer = 0
    ''' <summary>
    ''' The setter writes the filter control's Visible only when it differs from the new value, so
    ''' setting the current value again changes nothing on screen.
    ''' </summary>
    Public Property FilesFilterVisible As Boolean
        Get
            Return _FilesFilterVisible
        End Get
        Set(value As Boolean)
            _FilesFilterVisible = value
            If _CtlFilesFilter.Visible <> _FilesFilterVisible Then
                _CtlFilesFilter.Visible = _FilesFilterVisible
            End If
        End Set
    End Property
#End Region ' Properties

#Region ".........................New.........................."
    Public Sub New()
        MyBase.New()
        InitializeComponent()

        ' Keys ignore case, so a lookup of "dirmissing" finds the entry stored as "DirMissing".
        _dicBmp = New Dictionary(Of String, Bitmap)(StringComparer.OrdinalIgnoreCase)
        ' Where the system has no system folder (Mono), the root of the program's drive stands in.
        Dim strSysDir As String = If(Environment.SystemDirectory.Length > 0, Environment.SystemDirectory, IO.Path.GetPathRoot(AppDir))
        _dicBmp.Add("RootMissing", GetMissingBitmap(IO.Directory.GetDirectoryRoot(strSysDir)))
        _dicBmp.Add("DriveMissing", GetMissingBitmap("\\" & System.Environment.MachineName))
        _dicBmp.Add("DirMissing", GetMissingBitmap(strSysDir))
        ' When no icon can be taken from the system folder, a blank 16x16 bitmap is stored
        ' instead, so the "Dir" key is present in every case.
        _dicBmp.Add("Dir", If(MyIcon.GetSmallIconToBitmap(strSysDir), New Bitmap(16, 16)))
        _dicBmp.Add("DirError", GetBitmapDirError)
        _dicBmp.Add("FileError", GetBitmapFileError)

        Dim u As Infragistics.Win.UltraWinListView.UltraListView
        u = UltraListView1
        u.View = Infragistics.Win.UltraWinListView.UltraListViewStyle.SmallIcon
        ' A FontSize of zero or less keeps the designer font; only a positive value replaces it.
        If clsGlobal.FontSize > 0 Then u.Font = New Font(Font.FontFamily, clsGlobal.FontSize)
        u.MainColumn.Text = "Name"
        u.ViewSettingsDetails.ColumnAutoSizeMode = Infragistics.Win.UltraWinListView.ColumnAutoSizeMode.AllItems
        u.ViewSettingsDetails.AutoFitColumns = Infragistics.Win.UltraWinListView.AutoFitColumns.ResizeAllColumns

        Dim utlvsc As Infragistics.Win.UltraWinListView.UltraListViewSubItemColumn

        ' Columns are cleared first so that the four sub-item columns exist exactly once, under
        ' the keys used elsewhere to fill them.
        u.SubItemColumns.Clear()
        utlvsc = u.SubItemColumns.Add("DirectoryName") : utlvsc.Text = "DirectoryName" : utlvsc.DataType = GetType(String)
        utlvsc = u.SubItemColumns.Add("Extension") : utlvsc.Text = "Extension" : utlvsc.DataType = GetType(String)
        utlvsc = u.SubItemColumns.Add("FileType") : utlvsc.Text = "FileType" : utlvsc.DataType = GetType(String)
        utlvsc = u.SubItemColumns.Add("Path") : utlvsc.Text = "Path" : utlvsc.DataType = GetType(String)

        ' Keeping the selection drawn after focus leaves the list lets the user still see which
        ' items SelFiles and ActiveItem will report.
        u.ItemSettings.HideSelection = False

        ' Every value read here falls back to the field's declared default when the setting is
        ' absent.
        _FileSearchThumbsBbShow = CBool(clsGlobal.StA("FileSearchThumbsBbShow", False))
        _FileSearchErrorShow = CBool(clsGlobal.StA("FileSearchErrorShow", False))
        _FileSearchBackColorFilesExist = clsGlobal.StA("FileSearchBackColorFilesExist", Color.Empty)
        _FileSearchBackColorNoFilesExist = clsGlobal.StA("FileSearchBackColorNoFilesExist", Color.Empty)
        _FileSystemWatcherInternalBufferSize = CInt(clsGlobal.StA("FileSystemWatcherInternalBufferSize", 8192))
        _FilenamePrefix = clsGlobal.StA("FilenamePrefix", String.Empty)
        _FileSearchDoubleClickShellExecuteMode = CBool(clsGlobal.StA("FileSearchDoubleClickShellExecuteMode", True))

        Dim ut As Infragistics.Win.UltraWinTree.UltraTree
        ut = UltraTree1
        If clsGlobal.FontSize > 0 Then ut.Font = New Font(Font.FontFamily, clsGlobal.FontSize)
        ut.FullRowSelect = True
        ut.SelectionBehavior = Infragistics.Win.UltraWinTree.SelectionBehavior.FullRow
        ut.AllowDrop = True
        ut.AllowAutoDragScrolling = True
        ut.HideSelection = False

        ' Two extra node columns are added to the tree; NodeSort is set to sort descending, so
        ' nodes with a higher NodeSort value come first.
        _utncNodeSort = ut.Nodes.ColumnSetResolved.Columns.Add("NodeSort")
        _utncNodeMode = ut.Nodes.ColumnSetResolved.Columns.Add("NodeMode")

        _utncNodeSort.SortType = Infragistics.Win.UltraWinTree.SortType.Descending

        ' Courier New is monospaced, so each character of tooltip text takes the same width.
        UltraToolTipManager1.Appearance.FontData.Name = "Courier New"
        ' The lower error panel stays collapsed unless the FileSearchErrorShow setting is True.
        SplitContainer1.Panel2Collapsed = Not (_FileSearchErrorShow)

        ' Starts the control with an empty error list before any data is loaded.
        ErrorClear()

    End Sub
#End Region 'New

#Region ".........................DateFormat.........................."
    ''' <summary>
    ''' Joins the current culture's short date and long time patterns with a space; under en-US this
    ''' gives "M/d/yyyy h:mm:ss tt".
    ''' </summary>
    Private Shared ReadOnly Property DateFormat() As String
        Get
            Return String.Format("{0} {1}", System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern, System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.LongTimePattern)
        End Get
    End Property
    ''' <summary>
    ''' Only formats the number it is given: 1234567 becomes "1,234,567 KB" and 0 becomes "0 KB";
    ''' any division into kilobytes has to be done by the caller.
    ''' </summary>
    Private Shared ReadOnly Property FileSizeFormat() As String
        Get
            Return "#,###,##0 KB"
        End Get
    End Property
#End Region ' DateFormat

#Region ".........................ViewMode.........................."
    ''' <summary>
    ''' Besides swapping the visible view, the setter puts the ToolViewMode button into the matching
    ''' state (checked for the list, unchecked for the tree) and changes it only when the state
    ''' differs; any other enum value leaves both views as they are.
    ''' </summary>
    Public Property ViewMode As EnumViewMode
        Get
            Return _ViewMode
        End Get
        Set(value As EnumViewMode)
            _ViewMode = value
            If _ViewMode = EnumViewMode.evmListView Then
                If UltraToolbarsManager1.Tools.Exists("ToolViewMode") Then
                    With DirectCast(UltraToolbarsManager1.Tools("ToolViewMode"), Infragistics.Win.UltraWinToolbars.StateButtonTool)
                        If Not (.Checked) Then .InitializeChecked(True)
                    End With
                End If
                With UltraTree1
                    .Dock = DockStyle.None
                    .Visible = False
                End With
                With UltraListView1
                    .Dock = DockStyle.Fill
                    .Visible = True
                End With
            ElseIf _ViewMode = EnumViewMode.evmTreeView Then
                If UltraToolbarsManager1.Tools.Exists("ToolViewMode") Then
                    With DirectCast(UltraToolbarsManager1.Tools("ToolViewMode"), Infragistics.Win.UltraWinToolbars.StateButtonTool)
                        If (.Checked) Then .InitializeChecked(False)
                    End With
                End If
                With UltraListView1
                    .Dock = DockStyle.None
                    .Visible = False
                End With
                With UltraTree1
                    .Dock = DockStyle.Fill
                    .Visible = True
                End With
            End If
        End Set
    End Property
#End Region ' ViewMode

#Region ".........................NodeExpandMode.........................."
    ''' <summary>
    ''' Expand mode opens every tree node; any other value collapses the whole tree and then reopens
    ''' the path to each of the three CamFiles folders, so they stay in view after the collapse.
    ''' </summary>
    Public Property NodeExpandMode() As EnumNodeExpandMode
        Get
            Return _NodeExpandMode
        End Get
        Set(ByVal value As EnumNodeExpandMode)
            _NodeExpandMode = value
            With UltraTree1
                If _NodeExpandMode = EnumNodeExpandMode.enmExpand Then
                    With DirectCast(UltraToolbarsManager1.Tools("ToolNodeExpandMode"), Infragistics.Win.UltraWinToolbars.StateButtonTool)
                        If Not (.Checked) Then .InitializeChecked(True)
                    End With
                    .ExpandAll()
                Else
                    With DirectCast(UltraToolbarsManager1.Tools("ToolNodeExpandMode"), Infragistics.Win.UltraWinToolbars.StateButtonTool)
                        If (.Checked) Then .InitializeChecked(False)
                    End With
                    .CollapseAll()
                    ' Without loaded CamFiles there are no folders to reopen, so the collapse
                    ' stands alone.
                    If _CamFiles IsNot Nothing Then
                        ExpandToDir(_CamFiles.DirJob)
                        ExpandToDir(_CamFiles.DirNc)
                        ExpandToDir(_CamFiles.DirOpt)
                    End If
                End If
            End With
        End Set
    End Property
#End Region ' NodeExpandMode

#Region ".........................CamFiles.........................."
    Public Property CamFiles() As CamFiles
        Get
            Return _CamFiles
        End Get
        Set(ByVal value As CamFiles)
            ' The order matters: the watchers are stopped before _CamFiles changes, and
            ' _dsCtlFileDir is cleared so that DataLoad builds from the new value instead of
            ' reusing the previous data set. Exceptions go to the error list rather than to the
            ' caller.
            Try
                FileSystemWatcherStop()
                _CamFiles = value
                _dsCtlFileDir = Nothing

                DataLoad()
                FileSystemWatcherStart()
            Catch ex As Exception
                ErrorAdd(ex.ToString)
            End Try
        End Set
    End Property
#End Region ' CamFiles

#Region ".........................SelFiles.........................."
    ''' <summary>
    ''' Returns paths only for Tag 3 entries whose file exists on disk at the moment of the call;
    ''' with no selection, or with a view mode other than list or tree, the list is empty.
    ''' </summary>
    Public ReadOnly Property SelFiles() As List(Of String)
        Get
            Dim lstT As List(Of String)
            Try
                lstT = New List(Of String)
                If _ViewMode = EnumViewMode.evmListView Then
                    If UltraListView1.SelectedItems.Count > 0 Then
                        For Each ultlvi As Infragistics.Win.UltraWinListView.UltraListViewItem In UltraListView1.SelectedItems
                            Dim sT As String = ListViewKeyToFile(ultlvi.Key)
                            If CInt(ultlvi.Tag) = 3 AndAlso System.IO.File.Exists(sT) Then
                                lstT.Add(sT)
                            End If
                        Next
                    End If
                ElseIf _ViewMode = EnumViewMode.evmTreeView Then
                    If UltraTree1.SelectedNodes.Count > 0 Then
                        For Each utn As Infragistics.Win.UltraWinTree.UltraTreeNode In UltraTree1.SelectedNodes
                            If CInt(utn.Tag) = 3 AndAlso System.IO.File.Exists(utn.Key) Then
                                lstT.Add(utn.Key)
                            End If
                        Next
                    End If
                End If
                Return lstT
            Catch ex As Exception
                Throw
            End Try
        End Get
    End Property
#End Region ' SelFiles

#Region ".........................SelFilesWithZip.........................."
    Public ReadOnly Property SelFilesWithZip() As List(Of String)
        Get
            Dim lstT As List(Of String)
            Try
                lstT = New List(Of String)
                If _ViewMode = EnumViewMode.evmListView Then
                    If UltraListView1.SelectedItems.Count > 0 Then
                        For Each ultlvi As Infragistics.Win.UltraWinListView.UltraListViewItem In UltraListView1.SelectedItems
                            Dim sT As String = ListViewKeyToFile(ultlvi.Key)
                            ' And binds tighter than Or, so this reads (exists And Tag = 3) Or Tag
                            ' = 4: a Tag 4 item is added without the existence check, while a Tag
                            ' 3 item whose file is gone is skipped. And does not short-circuit, so
                            ' File.Exists runs for every item.
                            If System.IO.File.Exists(sT) And CInt(ultlvi.Tag) = 3 Or CInt(ultlvi.Tag) = 4 Then
                                lstT.Add(sT)
                            End If
                        Next
                    End If
                ElseIf _ViewMode = EnumViewMode.evmTreeView Then
                    If UltraTree1.SelectedNodes.Count > 0 Then
                        For Each utn As Infragistics.Win.UltraWinTree.UltraTreeNode In UltraTree1.SelectedNodes
                            ' Same grouping as in the list branch: Tag 4 nodes are added whatever
                            ' File.Exists returns, and Tag 3 nodes only when the file exists.
                            If System.IO.File.Exists(utn.Key) And CInt(utn.Tag) = 3 Or CInt(utn.Tag) = 4 Then
                                lstT.Add(utn.Key)
                            End If
                        Next
                    End If
                End If
                Return lstT
            Catch ex As Exception
                Throw
            End Try
        End Get
    End Property
#End Region ' SelFilesWithZip

#Region ".........................ActiveItem.........................."
    ''' <summary>
    ''' Gives the path of the active entry unless its Tag is 2 or 4, so any other tag, 3 included,
    ''' yields a path; with no active entry, or an excluded tag, the result is an empty string.
    ''' </summary>
    Public ReadOnly Property ActiveItem As String
        Get
            Dim sT As String
            Try
                sT = ""
                If _ViewMode = EnumViewMode.evmListView Then
                    ' AndAlso guards the Nothing check, so the Tag tests run only when an active
                    ' item exists; the inner And evaluates both Tag comparisons.
                    If UltraListView1.ActiveItem IsNot Nothing AndAlso
                        (Not (CInt(UltraListView1.ActiveItem.Tag) = 2) And
                        Not (CInt(UltraListView1.ActiveItem.Tag) = 4)) Then
                        sT = ListViewKeyToFile(UltraListView1.ActiveItem.Key)
                    End If
                ElseIf _ViewMode = EnumViewMode.evmTreeView Then
                    If UltraTree1.ActiveNode IsNot Nothing AndAlso
                        (Not (CInt(UltraTree1.ActiveNode.Tag) = 2) And
                        Not (CInt(UltraTree1.ActiveNode.Tag) = 4)) Then
                        sT = UltraTree1.ActiveNode.Key
                    End If
                End If
                Return sT
            Catch ex As Exception
                Throw
            End Try
        End Get
    End Property
#End Region ' ActiveItem

#Region ".........................ActiveCamFile.........................."
    ''' <summary>
    ''' Maps the active Tag 3 or Tag 4 entry to its CamFile by using the entry's path as the key
    ''' into _CamFiles.dicFile. When nothing is loaded, or the key is not found, the result is
    ''' Nothing.
    ''' </summary>
    Public ReadOnly Property ActiveCamFile() As CamFile
        Get
            Try
                If _CamFiles Is Nothing Then Return Nothing

                Dim sT As String
                sT = ""
                If _ViewMode = EnumViewMode.evmListView Then
                    If UltraListView1.ActiveItem IsNot Nothing AndAlso
                           (CInt(UltraListView1.ActiveItem.Tag) = 3 Or CInt(UltraListView1.ActiveItem.Tag) = 4) Then
                        sT = ListViewKeyToFile(UltraListView1.ActiveItem.Key)
                    End If
                ElseIf _ViewMode = EnumViewMode.evmTreeView Then
                    If UltraTree1.ActiveNode IsNot Nothing AndAlso
                       (CInt(UltraTree1.ActiveNode.Tag) = 3 Or CInt(UltraTree1.ActiveNode.Tag) = 4) Then
                        sT = UltraTree1.ActiveNode.Key
                    End If
                End If
                ' sT stays empty when no qualifying entry is active, and the result then depends
                ' only on this dictionary lookup.
                If _CamFiles.dicFile.ContainsKey(sT) Then
                    Return _CamFiles.dicFile(sT)
                Else
                    Return Nothing
                End If
            Catch ex As Exception
                Throw
            End Try
        End Get
    End Property
#End Region ' ActiveCamFile

#Region ".........................ActiveCamFile2.........................."
    ''' <summary>
    ''' Turns ActiveCamFile into a path string: for an entry marked IsZipEntry, the result is
    ''' whatever GetFileIfZipFileEntry returns for its FullName with TmpDirCam; otherwise it is
    ''' FullName as stored. With no active CamFile the result is an empty string.
    ''' </summary>
    Public ReadOnly Property ActiveCamFile2() As String
        Get
            Try
                Dim sT As String
                sT = ""
                Dim camff As CamFile = Me.ActiveCamFile
                If camff IsNot Nothing Then
                    If camff.IsZipEntry Then
                        sT = GetFileIfZipFileEntry(camff.FullName, TmpDirCam)
                    Else
                        sT = camff.FullName
                    End If
                End If
                Return sT
            Catch ex As Exception
                Throw
            End Try
        End Get
    End Property
#End Region ' ActiveCamFile2

End Class
