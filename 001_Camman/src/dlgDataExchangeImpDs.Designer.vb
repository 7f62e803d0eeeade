Imports Infragistics.Win
Imports Infragistics.Win.UltraWinToolbars
Imports MelneNor
Imports JalleLia

''' <summary>
''' Import of another CAMMAN database (frmMdi: ToolImportFromDs): the options in GalsaRen1 choose the
''' source connection (DcKey); its tables are read into _objDsDst and shown table by table in
''' UltraGrid1, and OK writes them into the current database (StA "DcCnn").
''' </summary>
Partial Public Class dlgDataExchangeImpDs
  Inherits System.Windows.Forms.Form

  Friend WithEvents GalsaRen1 As GalsaRen.GalsaRen
  Friend WithEvents OK_Button As System.Windows.Forms.Button
  Friend WithEvents Cancel_Button As System.Windows.Forms.Button

  Public Sub New()
    InitializeComponent()
  End Sub

  Private Sub InitializeComponent()
    Me.UltraGrid1 = New Infragistics.Win.UltraWinGrid.UltraGrid() With {.Name = "UltraGrid1", .Dock = DockStyle.Fill}
    Me.GalsaRen1 = New GalsaRen.GalsaRen() With {.Name = "GalsaRen1", .Dock = DockStyle.Left, .Width = 360}
    Me.OK_Button = New System.Windows.Forms.Button() With {.Name = "OK_Button", .Text = "OK"}
    Me.Cancel_Button = New System.Windows.Forms.Button() With {.Name = "Cancel_Button", .Text = "Cancel", .DialogResult = DialogResult.Cancel}
    Dim pnl As New FlowLayoutPanel() With {.Dock = DockStyle.Bottom, .Height = 36, .FlowDirection = FlowDirection.RightToLeft}
    pnl.Controls.AddRange({Me.Cancel_Button, Me.OK_Button})
    Me.StatusStrip1 = New System.Windows.Forms.StatusStrip() With {.Name = "StatusStrip1"}
    Me.UltraToolbarsManager1 = New UltraToolbarsManager() With {.DockWithinContainer = Me}
    Me.Controls.AddRange({Me.UltraGrid1, Me.GalsaRen1, pnl, Me.StatusStrip1})
    Me.AcceptButton = Me.OK_Button
    Me.CancelButton = Me.Cancel_Button
    Me.ClientSize = New System.Drawing.Size(1000, 600)
    Me.StartPosition = FormStartPosition.CenterParent
    Me.Name = "dlgDataExchangeImpDs"
    AddHandler UltraToolbarsManager1.ToolClick, AddressOf UltraToolbarsManager1_ToolClick
    AddHandler GalsaRen1.PropertyValueChanged, AddressOf GalsaRen1_PropertyValueChanged
    AddHandler UltraGrid1.InitializeRow, AddressOf UltraGrid1_InitializeRow
    AddHandler UltraGrid1.MouseEnterElement, AddressOf UltraGrid1_MouseEnterElement
    AddHandler UltraGrid1.MouseUp, AddressOf UltraGrid1_MouseUp
    AddHandler UltraGrid1.AfterRowActivate, AddressOf UltraGrid1_AfterRowActivate
    AddHandler UltraGrid1.AfterSelectChange, AddressOf UltraGrid1_AfterSelectChange
  End Sub

  Private Sub dlgDataExchangeImpDs_Load(sender As Object, e As EventArgs) Handles Me.Load
    Try
      _dbDc = New BrariTro.BrariTroCls(clsGlobal.StA("DcCnn"))
      _objImpDs = New clsDataExchangeImpDs(Name, clsGlobal.StA, clsGlobal.StU)
      _objDsDst = New DsNcData
      _objDsSrc = New DsNcData
      DataCount()
      _UgFilenameT = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir(), String.Format("{0}_{1}.xml", Name, UltraGrid1.Name))
      _UgKeyT = Name & "." & UltraGrid1.Name
      GalsaRen1.SelectedObject = _objImpDs
      StatusStripInit()
      ' The grid's context menu (UltraGrid1_MouseUp).
      UTbsMng.Init(UltraToolbarsManager1, New Dictionary(Of String, cUT) From {
        {"ToolPropertyColumns", New cUT(enumToolType.ButtonTool, ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing)},
        {"ToolPropertyGrid", New cUT(enumToolType.ButtonTool, ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing)},
        {"ToolResetLayoutUg", New cUT(enumToolType.ButtonTool, ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing)},
        {"ToolSaveLayoutUg", New cUT(enumToolType.ButtonTool, ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing)},
        {"ToolCustomize", New cUT(enumToolType.ButtonTool, ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing)},
        {"MenuPopupProperty", New cUT(enumToolType.MenuPopup, ToolDisplayStyle.ImageAndText, Shortcut.None, False, New List(Of cUTP) From {
          New cUTP("ToolPropertyColumns", DefaultableBoolean.Default), New cUTP("ToolPropertyGrid", DefaultableBoolean.Default),
          New cUTP("ToolResetLayoutUg", DefaultableBoolean.True), New cUTP("ToolSaveLayoutUg", DefaultableBoolean.Default),
          New cUTP("ToolCustomize", DefaultableBoolean.True)})}},
        New Dictionary(Of String, cUB), New Dictionary(Of String, cURT), "", New List(Of String))
      UTbsMng.Localize(UltraToolbarsManager1, clsGlobal.Rm, "Camman")
      UltraGridInit()
      If CStr(_objImpDs.DcKey).Length > 0 Then DataLoadDs() Else DataLoad(_objImpDs.ImpTable.ToString)
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
    If Not ImportFromDs() Then Return
    _objImpDs.SaveSettings()
    DialogResult = DialogResult.OK
  End Sub

  ''' <summary>
  ''' Compares the read rows with the current database (_objDsSrc): without ImpDbClear a row whose key
  ''' is there already changes it, or with ImpDbMergePreserveChanges stays unchanged and is not
  ''' written; the counts per table go to _dicDtAdded and _dicDtModified.
  ''' </summary>
  Private Sub DataCount()
    _dicDtAdded = New Dictionary(Of String, Long)
    _dicDtModified = New Dictionary(Of String, Long)
    For Each strTab As String In [Enum].GetNames(GetType(enumTable))
      Dim dtSrc As DataTable = _objDsSrc.Tables(strTab)
      For Each dr As DataRow In _objDsDst.Tables(strTab).Select()
        If _objImpDs.ImpDbClear OrElse dtSrc.PrimaryKey.Length = 0 Then Continue For
        If dtSrc.Rows.Find(dtSrc.PrimaryKey.Select(Function(c) dr(c.ColumnName)).ToArray) Is Nothing Then Continue For
        dr.AcceptChanges()
        If Not _objImpDs.ImpDbMergePreserveChanges Then dr.SetModified()
      Next
      _dicDtAdded(strTab) = _objDsDst.Tables(strTab).Select("", "", DataViewRowState.Added).Length
      _dicDtModified(strTab) = _objDsDst.Tables(strTab).Select("", "", DataViewRowState.ModifiedCurrent).Length
    Next
  End Sub

End Class
