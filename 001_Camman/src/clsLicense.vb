''' <summary>
''' Works out which products are licensed and provides helpers for entering a license and for
''' listing file version details. CheckLicenses first asks the shared clsGicLic instance from objL
''' how many days each product has left. It then uses the hardware key through clsCodeMeter only for
''' products that are still unlicensed, and stores the results in clsGlobal.LicenseCam, LicenseNst
''' and LicenseFirmCodeType. Messages from both stages are collected in one buffer and shown
''' together at the end. License uses the same cached objL for its entry dialog, while GetLicenes
''' works on its own and reads the version resources of the executables and libraries in the
''' application folder.
''' </summary>
Public Class clsLicense
  ''' <summary>
  ''' Values 0 and 1 match the product indices that CheckLicenses passes as literal integers to
  ''' Check and LstAddId.Item.
  ''' </summary>
  Public Enum liLicenseProductType
    liLCCam = 0
    liLCNst = 1
  End Enum

  ''' <summary>
  ''' Shared cache behind objL, so every caller in the process works with one instance.
  ''' </summary>
  Private Shared _objL As clsGicLic = Nothing
  Public Shared ReadOnly Property objL As clsGicLic
    Get
      Try
        ' The instance is created on first access only; if the constructor throws, _objL stays
        ' Nothing, so the next access tries again.
        If _objL Is Nothing Then
          _objL = New Camman.clsGicLic
        End If
        Return _objL
      Catch ex As Exception
        MsgBox(ex.ToString, MsgBoxStyle.Critical)
        ' Callers must allow for Nothing here; CheckLicenses and License both test for it before
        ' their first use.
        Return Nothing
      End Try
    End Get
  End Property
  ''' <summary>
  ''' get currently licensed ids and compare with hardware key; set global license properties
  ''' </summary>
  Public Shared Sub CheckLicenses()
    Try
      ' Both flags are reset first because every later path can only set them to True, so a
      ' repeated call starts again from unlicensed.
      clsGlobal.LicenseCam = False
      clsGlobal.LicenseNst = False

      Dim msg As New System.Text.StringBuilder
      Dim intDiffDays As Long = 0
      If Not objL Is Nothing Then
        '  licenses Cam
        intDiffDays = 0
        ' Check returns a day count: a positive value means days remaining, a negative value means
        ' days since expiry.
        intDiffDays = objL.Check(CType(0, Integer))
        ' A message is added only when the count is at or below objL.MsgDays; for example, if
        ' MsgDays were 30, a result of 5 adds the "expires in 5 days" line, 100 adds nothing, and
        ' -3 adds the "expired 3 days ago" line.
        If intDiffDays <> 0 And intDiffDays <= objL.MsgDays Then
          If intDiffDays = 0 Then
            msg.AppendLine(clsGlobal.Rm.GetString("Msg_GicLicenseMsgCam0", "Lizenz: '{0}' ist abgelaufen!", New Object() {objL.LstAddId.Item(0)}))
          ElseIf intDiffDays > 0 Then
            msg.AppendLine(clsGlobal.Rm.GetString("Msg_GicLicenseMsgCam1", "Lizenz: '{0}' läuft in {1} Tag(en) ab!", New Object() {objL.LstAddId.Item(0), intDiffDays}))
          Else
            msg.AppendLine(clsGlobal.Rm.GetString("Msg_GicLicenseMsgCam2", "Die Lizenz: '{0}' ist seit {1} Tag(en) abgelaufen!", New Object() {objL.LstAddId.Item(0), intDiffDays}))
          End If
        End If
        ' Only a positive count marks the product licensed; with -3 LicenseCam stays False and the
        ' hardware key is tried below.
        If intDiffDays > 0 Then clsGlobal.LicenseCam = True
        '  licenses Nst
        intDiffDays = 0
        ' Same sequence for the second product, using index 1 for both Check and the id shown in
        ' the message.
        intDiffDays = objL.Check(CType(1, Integer))
        If intDiffDays <> 0 And intDiffDays <= objL.MsgDays Then
          If intDiffDays = 0 Then
            msg.AppendLine(clsGlobal.Rm.GetString("Msg_GicLicenseMsgNst0", "Lizenz: '{0}' ist abgelaufen!", New Object() {objL.LstAddId.Item(1)}))
          ElseIf intDiffDays > 0 Then
            msg.AppendLine(clsGlobal.Rm.GetString("Msg_GicLicenseMsgNst1", "Lizenz: '{0}' läuft in {1} Tag(en) ab!", New Object() {objL.LstAddId.Item(1), intDiffDays}))
          Else
            msg.AppendLine(clsGlobal.Rm.GetString("Msg_GicLicenseMsgNst2", "Die Lizenz: '{0}' ist seit {1} Tag(en) abgelaufen!", New Object() {objL.LstAddId.Item(1), intDiffDays}))
          End If
        End If
        If intDiffDays > 0 Then clsGlobal.LicenseNst = True
      End If

      Dim NstMode As Boolean = CBool(clsGlobal.StA("NstMode", False))
      Dim CodeMeterExists As Boolean = clsCodeMeter.CodeMeterExists
      '  if software licenses okay --> return; else check hardware key
      If clsGlobal.LicenseCam = True AndAlso (NstMode = False Or (NstMode = True And clsGlobal.LicenseNst = True)) Then
        ' Shows any expiry warnings collected so far, because the dialog at the end is never
        ' reached on this early exit.
        If msg.Length > 0 Then MelneNor.MyMsgBox.Show(msg.ToString, MsgBoxStyle.Information, Nothing)
        If CodeMeterExists = True Then
          ' The firm code is still read from the key when one is present, so LicenseFirmCodeType
          ' is filled even when the software license is enough.
          clsGlobal.LicenseFirmCodeType = clsCodeMeter.AccessCmStickFirmCode(clsCodeMeter.cmProductCodeType.cmPCCam)
        End If
        Exit Sub
      End If

      If CodeMeterExists = True Then
        If clsGlobal.LicenseCam = False Then
          Dim strMessageCm As String = Nothing
          Dim firmCodeCam As clsCodeMeter.cmFirmCodeType = clsCodeMeter.cmFirmCodeType.cmFCNo
          ' AccessCmStick2 receives the current firm code and returns the firm code it found
          ' through firmCodeCam; that value replaces the global one on the next line.
          Dim lngErrorCm As clsCodeMeter.cmAccessResultType = clsCodeMeter.AccessCmStick2(clsGlobal.LicenseFirmCodeType, clsCodeMeter.cmProductCodeType.cmPCCam, strMessageCm, objL.LstAddId.Item(0), firmCodeCam)
          clsGlobal.LicenseFirmCodeType = firmCodeCam
          If lngErrorCm = clsCodeMeter.cmAccessResultType.cmARLicensed Then
            clsGlobal.LicenseCam = True
          Else
            If strMessageCm.Length > 0 Then
              ' The product id goes before the key's message so the user can tell which product
              ' failed.
              msg.AppendLine(objL.LstAddId.Item(0))
              msg.AppendLine()
              msg.AppendLine(strMessageCm)
            End If
          End If
        End If

        ' The second product is checked on the key only in NstMode, since outside that mode it
        ' does not affect the result.
        If clsGlobal.LicenseNst = False And NstMode = True Then
          Dim strMessageCm As String = Nothing
          Dim firmCodeNst As clsCodeMeter.cmFirmCodeType = clsCodeMeter.cmFirmCodeType.cmFCNo
          Dim lngErrorCm As clsCodeMeter.cmAccessResultType = clsCodeMeter.AccessCmStick2(clsGlobal.LicenseFirmCodeType, clsCodeMeter.cmProductCodeType.cmPCNst, strMessageCm, objL.LstAddId.Item(1), firmCodeNst)
          If lngErrorCm = clsCodeMeter.cmAccessResultType.cmARLicensed Then
            clsGlobal.LicenseNst = True
          Else
            If strMessageCm.Length > 0 Then
              ' Two blank lines separate this block from any earlier text in the same buffer.
              If msg.Length > 0 Then
                msg.AppendLine()
                msg.AppendLine()
              End If
              msg.AppendLine(objL.LstAddId.Item(1))
              msg.AppendLine()
              msg.AppendLine(strMessageCm)
            End If
          End If
        End If
      End If
      ' All collected text, from both the software check and the key check, is shown at once in a
      ' multiline text box that fills Panel1, with the OK button hidden.
      If msg.Length > 0 Then
        Dim dlg As New dlgInfo
        dlg.Name = "dlgCheckLicenses"
        dlg.Text = "CodeMeter"
        dlg.Icon = clsGlobal.Rm.GetIcon("ToolCodeMeter")
        dlg.OK_Button.Visible = False
        Dim txtbox As New System.Windows.Forms.TextBox
        dlg.Panel1.Controls.Add(txtbox)
        txtbox.Dock = System.Windows.Forms.DockStyle.Fill
        txtbox.WordWrap = False
        txtbox.Multiline = True
        txtbox.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        txtbox.Text = CStr(msg.ToString)
        dlg.ShowDialog()
      End If

    Catch ex As Exception
      ' Any exception leaves the flags as set up to that point, which is False for any product not
      ' yet confirmed.
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub
  ''' <summary>
  ''' show dialog to enter licence; return true if application must shutdown; else false
  ''' </summary>
  Public Shared Function License(ByVal hwnd As IntPtr) As Boolean
    Try
      ' Per the summary, a DialogResult.OK from Info means the application must shut down, so True
      ' is returned only in that case.
      If Not objL Is Nothing AndAlso objL.Info(hwnd) = Windows.Forms.DialogResult.OK Then
        Return True
      Else
        Return False
      End If
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
      ' Exceptions and a missing objL both give False, so a failure here never requests a
      ' shutdown.
      Return False
    End Try
  End Function

  ''' <summary>
  ''' create datatable with at least one row if file version informations were found
  ''' </summary>
  Public Shared Function GetLicenes() As DataTable
    'create license table ###################
    Dim dtl As New DataTable("Licene")
    ' The column names mirror the FileVersionInfo properties copied into each row below.
    With dtl
      .Columns.Add("Id", GetType(System.String))
      .Columns.Add("Comments", GetType(System.String))
      .Columns.Add("CompanyName", GetType(System.String))
      .Columns.Add("FileBuildPart", GetType(System.Int32))
      .Columns.Add("FileDescription", GetType(System.String))
      .Columns.Add("FileMinorPart", GetType(System.Int32))
      .Columns.Add("FileName", GetType(System.String))
      .Columns.Add("FilePrivatePart", GetType(System.Int32))
      .Columns.Add("FileVersion", GetType(System.String))
      .Columns.Add("InternalName", GetType(System.String))
      .Columns.Add("IsDebug", GetType(System.Boolean))
      .Columns.Add("IsPatched", GetType(System.Boolean))
      .Columns.Add("IsPreRelease", GetType(System.Boolean))
      .Columns.Add("IsPrivateBuild", GetType(System.Boolean))
      .Columns.Add("IsSpecialBuild", GetType(System.Boolean))
      .Columns.Add("Language", GetType(System.String))
      .Columns.Add("LegalCopyright", GetType(System.String))
      .Columns.Add("LegalTrademarks", GetType(System.String))
      .Columns.Add("OriginalFilename", GetType(System.String))
      .Columns.Add("PrivateBuild", GetType(System.String))
      .Columns.Add("ProductBuildPart", GetType(System.Int32))
      .Columns.Add("ProductMajorPart", GetType(System.Int32))
      .Columns.Add("ProductMinorPart", GetType(System.Int32))
      .Columns.Add("ProductName", GetType(System.String))
      .Columns.Add("ProductPrivatePart", GetType(System.Int32))
      .Columns.Add("ProductVersion", GetType(System.String))
      .Columns.Add("SpecialBuild", GetType(System.String))

      'define Primary key
      Dim PrimaryKeyColumns(0) As System.Data.DataColumn
      ' The array has one element, so the primary key is only the Id column, the file name.
      For i As Integer = 0 To PrimaryKeyColumns.Length - 1
        PrimaryKeyColumns(i) = .Columns.Item(i)
      Next
      .PrimaryKey = PrimaryKeyColumns
    End With

    Try
      'open and read from files###############


      Dim lst As New List(Of String)
      Dim strPath As String = My.Application.Info.DirectoryPath
      ' Only the top-level application folder is scanned, with executables first and then
      ' libraries, which sets the row order.
      lst.AddRange(System.IO.Directory.GetFiles(strPath, "*.exe", IO.SearchOption.TopDirectoryOnly))
      lst.AddRange(System.IO.Directory.GetFiles(strPath, "*.dll", IO.SearchOption.TopDirectoryOnly))

      ' File names are unique within one folder, so Id values do not collide with the primary key.
      For Each strF As String In lst
        Dim version As FileVersionInfo = System.Diagnostics.FileVersionInfo.GetVersionInfo(strF)
        Dim row As DataRow = dtl.NewRow
        row.Item("Id") = IO.Path.GetFileName(strF)
        ' If(x, "") turns Nothing into an empty string before Trim, which would otherwise throw on
        ' a missing resource string.
        row.Item("Comments") = If(version.Comments, "").Trim
        row.Item("CompanyName") = If(version.CompanyName, "").Trim
        row.Item("FileBuildPart") = version.FileBuildPart
        row.Item("FileDescription") = version.FileDescription
        row.Item("FileMinorPart") = version.FileMinorPart
        row.Item("FileName") = version.FileName.Trim
        row.Item("FilePrivatePart") = version.FilePrivatePart
        row.Item("FileVersion") = If(version.FileVersion, "").ToString.Trim
        row.Item("InternalName") = If(version.InternalName, "").Trim
        row.Item("IsDebug") = version.IsDebug
        row.Item("IsPatched") = version.IsPatched
        row.Item("IsPreRelease") = version.IsPreRelease
        row.Item("IsPrivateBuild") = version.IsPrivateBuild
        row.Item("IsSpecialBuild") = version.IsSpecialBuild
        row.Item("Language") = If(version.Language, "").Trim
        row.Item("LegalCopyright") = If(version.LegalCopyright, "").Trim
        row.Item("LegalTrademarks") = If(version.LegalTrademarks, "").Trim
        row.Item("OriginalFilename") = If(version.OriginalFilename, "").Trim
        row.Item("PrivateBuild") = version.PrivateBuild
        row.Item("ProductBuildPart") = version.ProductBuildPart
        row.Item("ProductMajorPart") = version.ProductMajorPart
        row.Item("ProductMinorPart") = version.ProductMinorPart
        row.Item("ProductName") = If(version.ProductName, "").Trim
        row.Item("ProductPrivatePart") = version.ProductPrivatePart
        row.Item("ProductVersion") = If(version.ProductVersion, "").ToString.Trim
        row.Item("SpecialBuild") = If(version.SpecialBuild, "").Trim
        dtl.Rows.Add(row)
      Next
      ' Marks every added row as Unchanged, so the returned table reports no pending changes.
      dtl.AcceptChanges()
    Catch ex As Exception
      ' On an error, such as an unreadable file, the message is shown and the rows added before
      ' the failure are still returned.
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
    Return dtl
  End Function
End Class
