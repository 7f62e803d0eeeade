Imports System.IO
Imports JalleLia

''' <summary>
''' Options of an export from frmData (database, zip or folder by call mode), edited in a property
''' grid; the caller reads ObjExpDb, ObjExpZip or ObjExpDir after OK.
''' </summary>
Public Class dlgDataExchangeExp
  Inherits dlgInfo

  Friend WithEvents GalsaRen1 As GalsaRen.GalsaRen
  ''' <summary>
  ''' The call mode decides which one of the three option objects Load creates.
  ''' </summary>
  Private _CallMode As IClsDataExchange.enumExpCallMode
  Private _intRowCount As Integer

  ''' <summary>
  ''' Only the object that matches the call mode is set. The other two stay Nothing, so callers must
  ''' test for Nothing.
  ''' </summary>
  Public ReadOnly Property ObjExpDb As clsDataExchangeExpDb
  Public ReadOnly Property ObjExpZip As clsDataExchangeExpZip
  Public ReadOnly Property ObjExpDir As clsDataExchangeExpDir

  Public Sub New(intCallMode As IClsDataExchange.enumExpCallMode, intRowCount As Integer)
    InitializeComponent()
    _CallMode = intCallMode
    _intRowCount = intRowCount
  End Sub

  Private Sub InitializeComponent()
    Me.GalsaRen1 = New GalsaRen.GalsaRen() With {.Name = "GalsaRen1", .Dock = System.Windows.Forms.DockStyle.Fill}
    Me.Panel1.Controls.Add(Me.GalsaRen1)
    Me.ClientSize = New System.Drawing.Size(520, 420)
    Me.Name = "dlgDataExchangeExp"
  End Sub

  Private Sub dlgDataExchangeExp_Load(sender As Object, e As EventArgs) Handles Me.Load
    Try
      ' Any mode other than ToDb or ToZip gets the folder options.
      Select Case _CallMode
        Case IClsDataExchange.enumExpCallMode.ToDb
          ' The key string is the prefix of every settings name that the option object reads and
          ' writes.
          _ObjExpDb = New clsDataExchangeExpDb("ExpDb", clsGlobal.StA, clsGlobal.StU)
          GalsaRen1.SelectedObject = _ObjExpDb
        Case IClsDataExchange.enumExpCallMode.ToZip
          _ObjExpZip = New clsDataExchangeExpZip("ExpZip", clsGlobal.StA, clsGlobal.StU)
          GalsaRen1.SelectedObject = _ObjExpZip
        Case Else
          _ObjExpDir = New clsDataExchangeExpDir("ExpDir", clsGlobal.StU)
          GalsaRen1.SelectedObject = _ObjExpDir
      End Select
      ' The resource key is built from the form name and the mode, for example
      ' "dlgDataExchangeExp_Text_ToZip". The row count is appended, giving "Export - [12]" for 12
      ' records.
      Me.Text = clsGlobal.Rm.GetString(Me.Name & "_Text_" & _CallMode.ToString, "Export") & String.Format(" - [{0}]", _intRowCount)
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>The options are kept for the next export only on OK.</summary>
  Public Overrides Sub OK_Button_Click(sender As Object, e As EventArgs)
    ' Only the object created in Load is non-Nothing, so exactly one set of options is saved.
    If _ObjExpDb IsNot Nothing Then _ObjExpDb.SaveSettings()
    If _ObjExpZip IsNot Nothing Then _ObjExpZip.SaveSettings()
    If _ObjExpDir IsNot Nothing Then _ObjExpDir.SaveSettings()
    MyBase.OK_Button_Click(sender, e)
  End Sub

End Class

''' <summary>Options of the export of the records' files into a folder (frmData: FileFromDatabaseToFolder), stored in StU under the key.</summary>
Public Class clsDataExchangeExpDir
  ''' <summary>
  ''' _Key is the prefix of every settings name, so "ExpDir" reads and writes "ExpDir_ExpFilter" and
  ''' so on.
  ''' </summary>
  Private _Key As String
  Private _StU As MelneNorSettings.MelneNorSettings

  Public Property ExpDir As String
  ''' <summary>File extensions to export, e.g. "*.nc;*.pdf".</summary>
  Public Property ExpFilter As String
  Public Property DatStructurMode As enumCamDatStructurMode
  Public Property ExpFileOverwrite As Boolean
  Public Property ExpErrorIgnore As Boolean

  Public Sub New(strKey As String, objStU As MelneNorSettings.MelneNorSettings)
    _Key = strKey
    _StU = objStU
    ' Defaults used when nothing is stored yet: the temp folder, "*.*", the Nc structure mode, no
    ' overwrite, and errors not ignored.
    ExpDir = CStr(_StU(_Key & "_ExpDir", EvteVik.EvteVik.TmpDir))
    ExpFilter = CStr(_StU(_Key & "_ExpFilter", "*.*"))
    ' The enum is stored as its Integer value and cast back here.
    DatStructurMode = CType(_StU(_Key & "_DatStructurMode", CInt(enumCamDatStructurMode.Nc)), enumCamDatStructurMode)
    ExpFileOverwrite = CBool(_StU(_Key & "_ExpFileOverwrite", False))
    ExpErrorIgnore = CBool(_StU(_Key & "_ExpErrorIgnore", False))
  End Sub

  Public Sub SaveSettings()
    ' Each property is written back under the same name that New read it from, so the next dialog
    ' starts with these values.
    _StU(_Key & "_ExpDir", Nothing) = ExpDir
    _StU(_Key & "_ExpFilter", Nothing) = ExpFilter
    _StU(_Key & "_DatStructurMode", Nothing) = DatStructurMode
    _StU(_Key & "_ExpFileOverwrite", Nothing) = ExpFileOverwrite
    _StU(_Key & "_ExpErrorIgnore", Nothing) = ExpErrorIgnore
  End Sub
End Class

''' <summary>
''' Import of records from the zip files (written by the zip export) in a folder into the current
''' database; with bolRecyclebin the folder is the recycle bin, so deleted records come back.
''' </summary>
Public Class dlgDataExchangeImpZip
  Inherits dlgInfo

  Friend WithEvents GalsaRen1 As GalsaRen.GalsaRen
  Private _bolRecyclebin As Boolean
  Private _objImpZip As clsDataExchangeImpZip

  Public Sub New(bolRecyclebin As Boolean)
    InitializeComponent()
    _bolRecyclebin = bolRecyclebin
  End Sub

  Private Sub InitializeComponent()
    Me.GalsaRen1 = New GalsaRen.GalsaRen() With {.Name = "GalsaRen1", .Dock = System.Windows.Forms.DockStyle.Fill}
    Me.Panel1.Controls.Add(Me.GalsaRen1)
    Me.ClientSize = New System.Drawing.Size(520, 420)
    Me.Name = "dlgDataExchangeImpZip"
  End Sub

  Private Sub dlgDataExchangeImpZip_Load(sender As Object, e As EventArgs) Handles Me.Load
    Try
      Me.Text = clsGlobal.Rm.GetString("ToolImportFromZip_Caption", "Import aus Zip")
      OK_Button.Enabled = Not clsGlobal.IsDbReadOnly
      _objImpZip = New clsDataExchangeImpZip("ImpZip", clsGlobal.StA, clsGlobal.StU)
      ' For the recycle bin, the folder comes from the RecycleBinDir application setting and
      ' replaces the stored import folder. SaveSettings on OK then stores that folder as well.
      If _bolRecyclebin Then _objImpZip.ImpDir = EvteVik.EvteVik.RecycleBinDirInitialize(CStr(clsGlobal.StA("RecycleBinDir", "")))
      GalsaRen1.SelectedObject = _objImpZip
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  Public Overrides Sub OK_Button_Click(sender As Object, e As EventArgs)
    Try
      ' If the folder does not exist, OK does nothing: the dialog stays open and no settings are
      ' saved.
      If Not Directory.Exists(_objImpZip.ImpDir) Then Exit Sub
      _objImpZip.SaveSettings()
      Dim objDataExchange As New ClsDataExchange
      With objDataExchange
        ' Only a destination is set up, the current connection from DcCnn. The zip files
        ' themselves are the source, which is why the WithoutSrc init is used.
        .DbDcDst = New BrariTro.BrariTroCls(CStr(clsGlobal.StA("DcCnn")))
        .DbDcDstInitWithoutSrc()
        .intExpRowModeD = _objImpZip.ImpRowModeD
        .intExpRowModeM = _objImpZip.ImpRowModeM
        .intDatStructurMode = _objImpZip.DatStructurMode
        .intDirDefaultMode = _objImpZip.ImpDirDefaultMode
        .strDstDir = "$(Temp)"
        ' The overwrite flag and its iterate flag are set together. When the option is off, both
        ' keep the defaults of ClsDataExchange.
        If _objImpZip.ImpFileOverwrite Then
          .OverWrite = True
          .OverWriteIterate = True
        End If
        If _objImpZip.ImpErrorIgnore Then
          .ErrIgnore = True
          .ErrIterate = True
        End If
      End With
      Using New MelneNor.WaitCursor
        ' Only .zip files directly in the folder are read. CancelAll, raised during an import,
        ' skips all remaining files.
        For Each strZip As String In Directory.GetFiles(_objImpZip.ImpDir, "*.zip", SearchOption.TopDirectoryOnly)
          objDataExchange.ImportFromZip(strZip)
          If objDataExchange.CancelAll Then Exit For
        Next
      End Using
      ' Errors from all files are collected and shown once at the end. The import still closes the
      ' dialog afterwards.
      If objDataExchange.HasErros Then objDataExchange.ShowDialog()
      objDataExchange.Dispose()
      MyBase.OK_Button_Click(sender, e)
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

End Class

''' <summary>Import of all records of another database (chosen connection DcKey) into the current database.</summary>
Public Class dlgDataExchangeImpDb
  Inherits dlgInfo

  Friend WithEvents GalsaRen1 As GalsaRen.GalsaRen
  Private _objImpDb As clsDataExchangeImpDb

  Public Sub New()
    InitializeComponent()
  End Sub

  Private Sub InitializeComponent()
    Me.GalsaRen1 = New GalsaRen.GalsaRen() With {.Name = "GalsaRen1", .Dock = System.Windows.Forms.DockStyle.Fill}
    Me.Panel1.Controls.Add(Me.GalsaRen1)
    Me.ClientSize = New System.Drawing.Size(520, 420)
    Me.Name = "dlgDataExchangeImpDb"
  End Sub

  Private Sub dlgDataExchangeImpDb_Load(sender As Object, e As EventArgs) Handles Me.Load
    Try
      Me.Text = clsGlobal.Rm.GetString("ToolImportFromDb_Caption", "Import aus Datenbank")
      OK_Button.Enabled = Not clsGlobal.IsDbReadOnly
      _objImpDb = New clsDataExchangeImpDb("ImpDb", clsGlobal.StA, clsGlobal.StU)
      GalsaRen1.SelectedObject = _objImpDb
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  Public Overrides Sub OK_Button_Click(sender As Object, e As EventArgs)
    Try
      ' The settings are saved before the checks below, so they are kept even when a check keeps
      ' the dialog open.
      _objImpDb.SaveSettings()
      Dim objDataExchange As New ClsDataExchange
      With objDataExchange
        ' The source connection is looked up by the DcKey chosen in the property grid.
        .DbDcSrc = BrariTro.BrariTroGlobal.GetDc(EvteVik.EvteVik.DcXml, CStr(_objImpDb.DcKey))
        .DbDcSrcInit()
        .DbDcDst = New BrariTro.BrariTroCls(CStr(clsGlobal.StA("DcCnn")))
        .DbDcDstInit()
        ' If the source lacks its tables or connection, OK returns and the dialog stays open.
        If Not .DbDcSrc.CheckCnnTables(True) Then Exit Sub
        ' The connection keys are compared without regard to case, so a database is never imported
        ' into itself.
        If .DbDcSrc.DataCnnKey.ToLower = .DbDcDst.DataCnnKey.ToLower Then
          MelneNor.MyMsgBox.Show(clsGlobal.Rm.GetString("Msg_DataExchangeToDbSourceEqualDestination", "Quelle = Ziel!"), MsgBoxStyle.Information)
          Exit Sub
        End If
        .intExpMode = _objImpDb.ImpMode
        .intExpRowModeD = _objImpDb.ImpRowModeD
        .intExpRowModeM = _objImpDb.ImpRowModeM
        .intDatStructurMode = _objImpDb.DatStructurMode
        .intDirDefaultMode = _objImpDb.ImpDirDefaultMode
        .strSrcDataComment = _objImpDb.ImpComment
        .strExpDsNcDataSchema = _objImpDb.ImpDsNcDataSchema
        .intPrimaryKeyMode = _objImpDb.PrimaryKeyMode
        .strDstDir = "$(Temp)"
        If _objImpDb.ImpFileOverwrite Then
          .OverWrite = True
          .OverWriteIterate = True
        End If
        If _objImpDb.ImpErrorIgnore Then
          .ErrIgnore = True
          .ErrIterate = True
        End If
      End With
      ' All source filenames are read into memory first, so the source connection is closed before
      ' any export starts.
      Dim dtSrc As New DataTable
      Using cnn As Common.DbConnection = objDataExchange.DbDcSrc.Pf.CreateConnection
        cnn.ConnectionString = objDataExchange.DbDcSrc.CnnStr
        cnn.Open()
        Using cmd As Common.DbCommand = cnn.CreateCommand
          cmd.CommandText = "SELECT FILENAME FROM NCDATA"
          dtSrc.Load(cmd.ExecuteReader)
        End Using
      End Using
      Using New MelneNor.WaitCursor
        For Each dr As DataRow In dtSrc.Rows
          ' Each filename is handed to ExportToDb on its own, and CancelAll ends the loop early.
          objDataExchange.ExportToDb(CStr(dr(0)), Nothing, Nothing)
          If objDataExchange.CancelAll Then Exit For
        Next
      End Using
      ' The errors collected over all records are shown once. The dialog then closes even when
      ' some records failed.
      If objDataExchange.HasErros Then objDataExchange.ShowDialog()
      objDataExchange.Dispose()
      MyBase.OK_Button_Click(sender, e)
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

End Class
