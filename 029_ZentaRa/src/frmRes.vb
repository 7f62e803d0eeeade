Imports System.IO
Imports System.Resources
Imports Infragistics.Win.UltraWinToolbars
Imports MelneNor
Imports EvteVik.EvteVik
Imports MelneNorResources.MelneNorResourceManager

Namespace ZentaRa
''' <summary>
''' The editor of one resource set: its strings (UltraGrid2) and pictures (UltraGrid1) with one
''' column per language, "Base" for the base file itself.
''' </summary>
Public Class frmRes
    ''' <summary>Nothing for a new document, which is saved under a name chosen then.</summary>
    Private _BaseFile As String = Nothing
    ''' <summary>The name the window shows ("Resources1" for a new document).</summary>
    Private _TmpFile As String = Nothing
    ''' <summary>
    ''' Tables(0) ResPic (Key, Type, Width, Height, languages), Tables(1) ResStr (Key, languages);
    ''' frmResView's ResFill reads and fills it.
    ''' </summary>
    Public _ds As DataSet

    ''' <summary>
    ''' Holds Nothing until a new document is saved for the first time; DataSave then sets it to the
    ''' chosen file.
    ''' </summary>
    Public ReadOnly Property BaseFile() As String
        Get
            Return _BaseFile
        End Get
    End Property
    Public ReadOnly Property TmpFile() As String
        Get
            Return _TmpFile
        End Get
    End Property

    ''' <summary>
    ''' The empty structure is built here so _ds is never Nothing before Load runs DataOpen;
    ''' strBaseFile may be Nothing, which marks a new document.
    ''' </summary>
    Public Sub New(ByVal strBaseFile As String, ByVal strTmpFile As String)
        InitializeComponent()
        _BaseFile = strBaseFile
        _TmpFile = strTmpFile
        _ds = GetDataSetStructur()
    End Sub

    ''' <summary>
    ''' The order matters: the toolbars are set up first, then the data is read, and LocalizeMe last
    ''' picks the icon and caption from _BaseFile and _TmpFile.
    ''' </summary>
    Private Sub frmRes_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            UltraTbsMngInit()
            DataOpen()
            LocalizeMe()
        Catch ex As Exception
            MsgBox(ex.Message + vbNewLine + ex.StackTrace, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub frmRes_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            ' The path is built exactly as in UltraTbsMngInit, so the layout saved here is the one
            ' restored the next time a window opens.
            UltraToolbarsManager1.SaveAsXml(Path.Combine(ComDocsAppUserDir(), GetStKey(Me.Name, NameOf(UltraToolbarsManager1)) & ".xml"), True)
        Catch ex As Exception
            MsgBox(ex.Message + vbNewLine + ex.StackTrace, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub UltraTbsMngInit()
        ' The tool keys defined here are the ones ToolClick dispatches on, so renaming a key needs
        ' the same change in both places.
        Dim dicT As New Dictionary(Of String, cUT)
        dicT.Add("ToolRefresh", New cUT(enumToolType.ButtonTool, ToolDisplayStyle.ImageAndText))
        dicT.Add("ToolSave", New cUT(enumToolType.ButtonTool, ToolDisplayStyle.ImageAndText, Shortcut.CtrlS))
        dicT.Add("ToolSaveAs", New cUT(enumToolType.ButtonTool, ToolDisplayStyle.ImageAndText))
        dicT.Add("ToolTrans", New cUT(enumToolType.ButtonTool, ToolDisplayStyle.ImageAndText))
        dicT.Add("ToolClose", New cUT(enumToolType.ButtonTool, ToolDisplayStyle.ImageAndText))
        dicT.Add("MenuPopupFile", New cUT(enumToolType.MenuTool, ToolDisplayStyle.TextOnlyAlways, , , New List(Of cUTP)({
                                              New cUTP("ToolRefresh"),
                                              New cUTP("ToolSave"),
                                              New cUTP("ToolSaveAs"),
                                              New cUTP("ToolTrans", Infragistics.Win.DefaultableBoolean.True),
                                              New cUTP("ToolClose", Infragistics.Win.DefaultableBoolean.True)})))
        Dim dicTb As New Dictionary(Of String, cUB)
        ' Only the File popup sits on the menu bar docked at the top; the single tools reach the
        ' bar through that popup.
        dicTb.Add("TbMenuBar", New cUB(DockedPosition.Top, 0, 0, False, False, New List(Of cUTP)({New cUTP("MenuPopupFile")})))
        Dim dicRtg As New Dictionary(Of String, cURTG)
        ' The ribbon group shows the same five tools as the File menu, but with Save first.
        dicRtg.Add("RibbonTabTool_Edit", New cURTG(, New List(Of cUTP)({
                                              New cUTP("ToolSave"),
                                              New cUTP("ToolSaveAs"),
                                              New cUTP("ToolRefresh"),
                                              New cUTP("ToolTrans"),
                                              New cUTP("ToolClose")})))
        Dim dicRt As New Dictionary(Of String, cURT)
        dicRt.Add("RibbonTabTool", New cURT(, dicRtg))
        ' Must stay equal to the path written in frmRes_FormClosing, or the saved layout is never
        ' found again.
        Dim strToolLayout As String = Path.Combine(ComDocsAppUserDir(), GetStKey(Me.Name, NameOf(UltraToolbarsManager1)) & ".xml")
        UTbsMng.Init(UltraToolbarsManager1, dicT, dicTb, dicRt, strToolLayout, New List(Of String)({"ToolSave"}))
        UTbsMng.Localize(UltraToolbarsManager1, Rm, "frmMdi_img16")
    End Sub

    Private Sub UltraToolbarsManager1_ToolClick(sender As Object, e As Infragistics.Win.UltraWinToolbars.ToolClickEventArgs) Handles UltraToolbarsManager1.ToolClick
        Try
            ' Dispatches on the keys defined in UltraTbsMngInit; a key not listed here is ignored.
            If e.Tool.Key = "ToolRefresh" Then
                DataOpen()
            ElseIf e.Tool.Key = "ToolSave" Then
                DataSave(False)
            ElseIf e.Tool.Key = "ToolSaveAs" Then
                DataSave(True)
            ElseIf e.Tool.Key = "ToolTrans" Then
                ' The dialog works on the string grid only; after OK the grid is redrawn to show
                ' what it changed.
                Dim dlg As New dlgTrans(UltraGrid2)
                If dlg.ShowDialog(Me) = DialogResult.OK Then UltraGrid2.Refresh()
            ElseIf e.Tool.Key = "ToolClose" Then
                Me.Close()
            End If
        Catch ex As Exception
            MsgBox(ex.Message + vbNewLine + ex.StackTrace, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Key is the primary key in both tables, so ResLoad can merge the entries that several files
    ''' hold for one key into one row with Rows.Find; the language columns beyond Base are added
    ''' later by ResLoad.
    ''' </summary>
    Private Function GetDataSetStructur() As DataSet
        Dim ds As New DataSet("Resources")
        With ds.Tables.Add("ResPic")
            .Columns.Add("Key", GetType(System.String))
            .Columns.Add("Type", GetType(System.String))
            .Columns.Add("Width", GetType(System.Int32))
            .Columns.Add("Height", GetType(System.Int32))
            .Columns.Add("Base", GetType(System.Drawing.Bitmap))
            .PrimaryKey = {.Columns("Key")}
        End With
        With ds.Tables.Add("ResStr")
            .Columns.Add("Key", GetType(System.String))
            .Columns.Add("Base", GetType(System.String))
            .PrimaryKey = {.Columns("Key")}
        End With
        DataSetLocalize(ds)
        Return ds
    End Function

    ''' <summary>(Re)reads every file of the resource set, one language column each.</summary>
    Private Sub DataOpen()
        Try
            ' UpdateData commits cells still in edit mode before the data set is thrown away and
            ' rebuilt.
            UltraGrid1.UpdateData()
            UltraGrid2.UpdateData()
            ' A fresh structure drops the rows and language columns of the previous read, so files
            ' removed from disk leave no stale columns.
            _ds = GetDataSetStructur()
            If Not IsNothing(_BaseFile) Then
                ' An empty language from GetLanguage marks the base file itself, which fills the
                ' Base column.
                For Each strFile As String In GetResourceFiles(_BaseFile)
                    Dim strColumnName As String = GetLanguage(strFile)
                    If strColumnName.Length = 0 Then strColumnName = "Base"
                    ResLoad(strFile, strColumnName)
                Next
            End If
            ' After AcceptChanges the loaded rows count as unchanged, so only the user's edits
            ' show up as changes.
            _ds.AcceptChanges()
            ' The binding is set after loading; Tables(0) pictures go to UltraGrid1 and Tables(1)
            ' strings to UltraGrid2.
            UltraGrid1.DataSource = _ds
            UltraGrid1.DataMember = _ds.Tables(0).TableName
            UltraGrid2.DataSource = _ds
            UltraGrid2.DataMember = _ds.Tables(1).TableName
        Catch ex As Exception
            MsgBox(ex.Message + vbNewLine + ex.StackTrace, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub ResLoad(ByVal strFile As String, ByVal strColumnName As String)
        ' Each language column is added to both tables, even when its file holds only strings or
        ' only pictures, so DataSave finds every language among the ResStr columns.
        If Not _ds.Tables(0).Columns.Contains(strColumnName) Then _ds.Tables(0).Columns.Add(strColumnName, GetType(System.Drawing.Bitmap))
        If Not _ds.Tables(1).Columns.Contains(strColumnName) Then _ds.Tables(1).Columns.Add(strColumnName, GetType(System.String))
        Dim strExt As String = Path.GetExtension(strFile).ToLower
        ' Assemblies are not read here: the DraveTo class fills _ds itself, inside a separate
        ' AppDomain.
        If strExt = ".dll" OrElse strExt = ".exe" Then
            ' Read in an AppDomain of its own, which unloads the assembly again.
            Dim domain As AppDomain = AppDomain.CreateDomain("frmRes")
            Try
                ' DraveTo.dll has to lie in the application's directory; the call loads it into
                ' the new domain and unwraps a proxy to it.
                Dim obj As Object = domain.CreateInstanceFrom(Path.Combine(My.Application.Info.DirectoryPath, "DraveTo.dll"), "DraveTo.DraveTo").Unwrap
                CType(obj, DraveTo.IDraveTo).Read(_ds, strFile, strColumnName, Path.GetFileName(_BaseFile))
            Finally
                ' Unload sits in Finally, so the domain goes away even when Read throws; the
                ' exception then reaches DataOpen's handler.
                AppDomain.Unload(domain)
            End Try
            Exit Sub
        End If
        Dim reader As IResourceReader
        If strExt = ".resx" Then
            ' BasePath lets file references inside the .resx resolve relative to the folder of the
            ' .resx itself.
            reader = New ResXResourceReader(strFile) With {.BasePath = Path.GetDirectoryName(strFile)}
        Else
            ' Any extension other than .resx is read as a binary .resources file.
            reader = New ResourceReader(strFile)
        End If
        Using reader
            For Each item As DictionaryEntry In reader
                ' Strings go to ResStr, and bitmaps and icons go to ResPic; values of any other
                ' type are skipped, so ResSave does not write them back.
                If TypeOf item.Value Is System.String Then
                    Dim row As DataRow = _ds.Tables(1).Rows.Find(item.Key)
                    ' A new row gets only its Key; the other language columns stay DBNull until
                    ' their files set them.
                    If IsNothing(row) Then row = _ds.Tables(1).Rows.Add(item.Key)
                    row(strColumnName) = item.Value
                ElseIf TypeOf item.Value Is System.Drawing.Bitmap OrElse TypeOf item.Value Is System.Drawing.Icon Then
                    ' Icons are held as bitmaps; the Type column turns them back into icons on saving.
                    Dim bmp As System.Drawing.Bitmap = If(TypeOf item.Value Is System.Drawing.Icon, CType(item.Value, System.Drawing.Icon).ToBitmap, CType(item.Value, System.Drawing.Bitmap))
                    Dim row As DataRow = _ds.Tables(0).Rows.Find(item.Key)
                    ' Type, Width and Height come from the first file that holds the key; later
                    ' files fill only their own column. Type holds the full type name, e.g.
                    ' System.Drawing.Icon, which ResSave compares.
                    If IsNothing(row) Then row = _ds.Tables(0).Rows.Add(item.Key, item.Value.GetType.ToString, bmp.Width, bmp.Height)
                    row(strColumnName) = bmp
                End If
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Writes one file per language column beside the base file ("Resources.resx",
    ''' "Resources.de.resx"). A new document or an assembly is saved as .resx or .resources under a
    ''' name chosen here.
    ''' </summary>
    Public Sub DataSave(ByVal SaveAs As Boolean)
        Try
            ' Commits cells still in edit mode so they are included in the files written.
            UltraGrid1.UpdateData()
            UltraGrid2.UpdateData()
            ' A new document, or a base file that is neither .resx nor .resources (for example
            ' App.exe), cannot be written in place, so Save turns into Save As.
            If IsNothing(_BaseFile) OrElse Not (_BaseFile.EndsWith(".resx", StringComparison.OrdinalIgnoreCase) OrElse _BaseFile.EndsWith(".resources", StringComparison.OrdinalIgnoreCase)) Then SaveAs = True
            If SaveAs Then
                Dim dlg As New SaveFileDialog
                dlg.Filter = Rm.GetString("SaveFileDialogFilterResources", "ResX (*.resx)|*.resx|Resources (*.resources)|*.resources")
                dlg.FileName = Path.GetFileName(_TmpFile)
                ' Cancelling leaves the file names and the data set as they were.
                If dlg.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
                _BaseFile = dlg.FileName
                ' Both names become the chosen file, so LocalizeMe shows it as the caption and
                ' switches to the document icon.
                _TmpFile = dlg.FileName
            End If
            ' The ResStr columns decide which files are written: Key is skipped, Base goes to
            ' _BaseFile, and every other column goes to its language file.
            For Each col As DataColumn In _ds.Tables(1).Columns
                If col.ColumnName <> "Key" Then ResSave(col.ColumnName)
            Next
            ' Everything counts as unchanged again only after all the files have been written.
            _ds.AcceptChanges()
            LocalizeMe()
        Catch ex As Exception
            MsgBox(ex.Message + vbNewLine + ex.StackTrace, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub ResSave(ByVal strLang As String)
        Dim strFile As String = _BaseFile
        ' Example: _BaseFile C:\x\Resources.resx with strLang "de" gives C:\x\Resources.de.resx,
        ' so every file of the set keeps the base file's format.
        If strLang <> "Base" Then strFile = Path.Combine(Path.GetDirectoryName(_BaseFile), Path.GetFileNameWithoutExtension(_BaseFile) & "." & strLang & Path.GetExtension(_BaseFile))
        Dim writer As IResourceWriter
        ' The writer is chosen by the target's extension, which always matches the base file's
        ' extension.
        If strFile.EndsWith(".resx", StringComparison.OrdinalIgnoreCase) Then
            writer = New ResXResourceWriter(strFile)
        Else
            writer = New ResourceWriter(strFile)
        End If
        ' A key without a text in this language is left out, so it falls back to the base text.
        For Each row As DataRow In _ds.Tables(1).Select("", "Key ASC")
            If Not IsDBNull(row(strLang)) Then writer.AddResource(row("Key").ToString, row(strLang).ToString)
        Next
        ' The check is needed because only ResLoad adds language columns to ResPic.
        If _ds.Tables(0).Columns.Contains(strLang) Then
            For Each row As DataRow In _ds.Tables(0).Select("", "Key ASC")
                If IsDBNull(row(strLang)) Then Continue For
                ' Rows read as icons were stored as bitmaps, so they are turned back into icons
                ' through an icon handle.
                If row("Type").ToString = "System.Drawing.Icon" Then
                    writer.AddResource(row("Key").ToString, System.Drawing.Icon.FromHandle(CType(row(strLang), System.Drawing.Bitmap).GetHicon))
                Else
                    writer.AddResource(row("Key").ToString, row(strLang))
                End If
            Next
        End If
        ' Generate writes the collected resources to the file, and Close releases it.
        writer.Generate()
        writer.Close()
    End Sub

    ''' <summary>
    ''' Repeats both localizing steps of Load, the caption and icon and the toolbar texts, without
    ''' reloading the data.
    ''' </summary>
    Public Sub LocalizeAll()
        Try
            LocalizeMe()
            UTbsMng.Localize(UltraToolbarsManager1, Rm, "frmMdi_img16")
        Catch ex As Exception
            MsgBox(ex.Message + vbNewLine + ex.StackTrace, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub LocalizeMe()
        ' The icon follows _BaseFile: the new-document icon until the first save, the document
        ' icon after it.
        Me.Icon = Rm.GetIcon(If(IsNothing(_BaseFile), "ResNew_img16", "ResDoc_img16"))
        ' _TmpFile is put into the frmRes_Text format; the "{0}" fallback shows only the name.
        Me.Text = Rm.GetString("frmRes_Text", "{0}", _TmpFile)
    End Sub
End Class
End Namespace
