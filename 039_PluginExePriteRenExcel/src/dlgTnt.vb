' Collects sender and delivery address data, types it into the external TNTSPEED program by
' simulated keystrokes, and then copies the PDF found at a configured path into directories
' derived from per-row records. Load reads the XML's "ncdata" table into _dtX and prefills the
' description and special fields from its first row. It also restores the sender fields from
' clsGlobal.StU and deletes any existing PDF at the configured path. The address search fills
' cb_Address, and choosing an entry copies that row's columns into the delivery text boxes. OK
' runs TntRun, which checks the directory and exe, drives the program until it exits, then calls
' TntPdfToCam, which copies the PDF to the path built by GetPdfLstFiles.
Option Explicit On

Imports System.Text.RegularExpressions
Imports System.Text
Imports System.Runtime.InteropServices
Imports System.IO

Public Class dlgTnt
  ''' <summary>
  ''' XML path from the constructor, read once by LoadDataFromXml during Load.
  ''' </summary>
  Private _xmlFile As String
  ''' <summary>
  ''' PDF path taken from clsGlobal.StA("TntFilePdf"); deleted during Load and checked again after
  ''' the external program has exited.
  ''' </summary>
  Private _pdfFile As String
  ''' <summary>
  ''' Rows of the XML "ncdata" table, or an empty table when there is none; row 0 feeds the prefills
  ''' and the filename pattern, and each row drives one record lookup in GetPdfLstFiles.
  ''' </summary>
  Private _dtX As DataTable = Nothing
  Private _dt As DataTable

  ''' <summary>
  ''' Used after AppActivate so the external program's main window has focus before SendKeys starts
  ''' typing into it.
  ''' </summary>
  <DllImport("User32.dll")>
  Private Shared Function SetForegroundWindow(ByVal hWnd As IntPtr) As Integer
  End Function

  Public Sub New(xmlFile As String)
    InitializeComponent()
    _xmlFile = xmlFile
  End Sub

  ''' <summary>
  ''' The dialog closes with OK only when TntRun returns True; a False result (missing directory or
  ''' exe, or an exception TntRun caught itself) leaves it open so the user can retry.
  ''' </summary>
  Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
    Try
      If (TntRun()) Then
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
      End If
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
    End Try
  End Sub

  Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
    Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    Me.Close()
  End Sub

  ''' <summary>
  ''' Stores the layout and the seven sender fields in clsGlobal.StU under "&lt;form
  ''' name&gt;.&lt;control&gt;.Text", the same keys Load reads back; renaming the form or a control
  ''' changes the key, so stored values would no longer be found.
  ''' </summary>
  Private Sub dlgTnt_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
    Try
      MelneNor.MyForm.LayoutSaveSize(Me, clsGlobal.StU, clsGlobal.LayoutSave)
      With clsGlobal.StU
        .Item(Name & ".tb_Sender_Account.Text") = tb_Sender_Account.Text
        .Item(Name & ".tb_Sender_01.Text") = tb_Sender_01.Text
        .Item(Name & ".tb_Sender_02.Text") = tb_Sender_02.Text
        .Item(Name & ".tb_Sender_03.Text") = tb_Sender_03.Text
        .Item(Name & ".tb_Sender_04.Text") = tb_Sender_04.Text
        .Item(Name & ".tb_Sender_05.Text") = tb_Sender_05.Text
        .Item(Name & ".tb_Sender_06.Text") = tb_Sender_06.Text
      End With
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
    End Try
  End Sub

  Private Sub dlgTnt_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load

    Try
      Me.Text = "CAMMAN -> TNT"
      Me.Icon = clsGlobal.Rm.GetIcon("CamExcel_TNT")
      ' Captions are cleared so the buttons show only their 16-pixel images.
      OK_Button.Text = ""
      Cancel_Button.Text = ""
      OK_Button.Image = clsGlobal.Rm.GetImage("Button_Accept", clsGlobal.Size16)
      Cancel_Button.Image = clsGlobal.Rm.GetImage("Button_Cancel", clsGlobal.Size16)
      Button1.Text = ""
      Button1.Image = clsGlobal.Rm.GetImage("ToolSettings", clsGlobal.Size16)

      MelneNor.MyForm.LayoutLoadSize(Me, clsGlobal.StU)
      MelneNor.MyForm.CursorPosition(Me)
      With clsGlobal.StU
        ' A field is overwritten only when its key exists in StU, so on first use the designer
        ' text stays.
        If (Not IsNothing(.Item(Name & ".tb_Sender_Account.Text"))) Then tb_Sender_Account.Text = CType(.Item(Name & ".tb_Sender_Account.Text"), String)
        If (Not IsNothing(.Item(Name & ".tb_Sender_01.Text"))) Then tb_Sender_01.Text = CType(.Item(Name & ".tb_Sender_01.Text"), String)
        If (Not IsNothing(.Item(Name & ".tb_Sender_02.Text"))) Then tb_Sender_02.Text = CType(.Item(Name & ".tb_Sender_02.Text"), String)
        If (Not IsNothing(.Item(Name & ".tb_Sender_03.Text"))) Then tb_Sender_03.Text = CType(.Item(Name & ".tb_Sender_03.Text"), String)
        If (Not IsNothing(.Item(Name & ".tb_Sender_04.Text"))) Then tb_Sender_04.Text = CType(.Item(Name & ".tb_Sender_04.Text"), String)
        If (Not IsNothing(.Item(Name & ".tb_Sender_05.Text"))) Then tb_Sender_05.Text = CType(.Item(Name & ".tb_Sender_05.Text"), String)
        If (Not IsNothing(.Item(Name & ".tb_Sender_06.Text"))) Then tb_Sender_06.Text = CType(.Item(Name & ".tb_Sender_06.Text"), String)
      End With

      ' On first use the default path is stored and saved so later runs read the same setting.
      If (IsNothing(clsGlobal.StA("TntFilePdf"))) Then
        clsGlobal.StA("TntFilePdf") = "C:\ESM\TNT-Etiketten.pdf"
        clsGlobal.StA.Save()
      End If
      _pdfFile = CStr(clsGlobal.StA("TntFilePdf"))
      ' Deleting here means the File.Exists check in TntPdfToCam succeeds only for a file written
      ' after this dialog loaded, not one left from an earlier run.
      If (File.Exists(_pdfFile)) Then File.Delete(_pdfFile)


      ' LoadDataFromXml returns Nothing when the XML has no "ncdata" table; substituting an empty
      ' table keeps the Rows.Count checks and row loops below and in GetPdfLstFiles working.
      _dtX = If(LoadDataFromXml(), New DataTable)

      ' Each tb_ text box in Panel1 shows its own control name as tooltip.
      For Each ctrl As Control In Panel1.Controls
        If (TypeOf ctrl Is TextBox AndAlso ctrl.Name.StartsWith("tb_")) Then ToolTip1.SetToolTip(ctrl, ctrl.Name)
      Next

      ' Order number is prepended and name appended to whatever tb_Special holds, so the result
      ' depends on column order: with columns OrderNumber "A1" then Name "P" and an empty field,
      ' it becomes "A1", then "A1 P".
      If (_dtX.Rows.Count > 0) Then
        For Each col As DataColumn In _dtX.Columns
          If (col.ColumnName.ToLower = "DrawingNumber".ToLower) Then
            If (_dtX.Rows(0).Item("DrawingNumber").ToString.Length > 0) Then tb_Description.Text = _dtX.Rows(0).Item("DrawingNumber").ToString
          ElseIf (col.ColumnName.ToLower = "Ordernumber".ToLower) Then
            If (_dtX.Rows(0).Item("OrderNumber").ToString.Length > 0) Then
              If (tb_Special.Text.Length = 0) Then
                tb_Special.Text = _dtX.Rows(0).Item("OrderNumber").ToString
              Else
                tb_Special.Text = _dtX.Rows(0).Item("OrderNumber").ToString + " " + tb_Special.Text
              End If
            End If
          ElseIf (col.ColumnName.ToLower = "Name".ToLower) Then
            If (_dtX.Rows(0).Item("Name").ToString.Length > 0) Then
              If (tb_Special.Text.Length = 0) Then
                tb_Special.Text = _dtX.Rows(0).Item("Name").ToString
              Else
                tb_Special.Text = tb_Special.Text + " " + _dtX.Rows(0).Item("Name").ToString
              End If
            End If
          End If
        Next
      End If

    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
    End Try

  End Sub

  Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles Button1.Click
    Try
      SettingsShow()
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
    End Try
  End Sub

#Region "Normale Funktionen"

  ''' <summary>
  ''' ReadXml infers the schema from the file; the result is Nothing when no table is named
  ''' "ncdata", and a missing or unreadable file throws into Load's catch.
  ''' </summary>
  Private Function LoadDataFromXml() As DataTable

    Dim ds As New DataSet
    ds.ReadXml(_xmlFile)
    ds.AcceptChanges()
    Return ds.Tables("ncdata")

  End Function

  ''' <summary>
  ''' The Finally block also runs on the early Exit Sub paths, so the wait cursor is always reset.
  ''' </summary>
  Private Sub btn_Search_Click(sender As Object, e As EventArgs) Handles btn_Search.Click
    Try
      UseWaitCursor = True
      Dim searchVal As String = tb_Search.Text
      If (searchVal.Length = 0) Then Exit Sub
      Dim searchCol As String = clsGlobal.Settings.ColumnInternal
      Dim dt As DataTable = clsGlobal.GetDataTableAddressListFind(searchVal, clsGlobal.Settings.OALType, False)
      If dt Is Nothing Then Exit Sub
      With cb_Address
        .Items.Clear()
        For Each dr As DataRow In dt.Rows
          ' Each entry is built from the configured ColumnInternal value and carries its whole
          ' DataRow, which cb_Address_SelectedIndexChanged reads back.
          .Items.Add(New cbValDr(CStr(dr(searchCol)), CStr(dr(searchCol)), dr))
        Next
        ' Setting index 0 raises SelectedIndexChanged, so the first hit fills the delivery fields
        ' at once; with several hits the list opens for the user to choose.
        If .Items.Count > 0 Then .SelectedIndex = 0
        If .Items.Count > 1 Then .DroppedDown = True
      End With

    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
    Finally
      UseWaitCursor = False
    End Try

  End Sub

  Private Sub cb_Address_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles cb_Address.SelectedIndexChanged
    Try
      Dim cbx As ComboBox = CType(sender, ComboBox)
      If (cbx.SelectedIndex = -1) Then Exit Sub
      Dim item As cbValDr = CType(cbx.SelectedItem, cbValDr)

      ' Only columns present in the result table are copied; a missing column leaves that text box
      ' with its earlier value.
      For Each col As DataColumn In item.DRow.Table.Columns
        If (col.ColumnName.ToLower = "CompanyName".ToLower) Then
          tb_Delivery_Address_01.Text = item.DRow("CompanyName").ToString
        ElseIf (col.ColumnName.ToLower = "StreetAddress".ToLower) Then
          tb_Delivery_Address_02.Text = item.DRow("StreetAddress").ToString
        ElseIf (col.ColumnName.ToLower = "PostalCode".ToLower) Then
          tb_Delivery_Address_03.Text = item.DRow("PostalCode").ToString
        ElseIf (col.ColumnName.ToLower = "City".ToLower) Then
          tb_Delivery_Address_04.Text = item.DRow("City").ToString
        ElseIf (col.ColumnName.ToLower = "Alias".ToLower) Then
          ' Dots in the alias become spaces.
          tb_Delivery_Address_05.Text = item.DRow("Alias").ToString.Replace(".", " ")
        ElseIf (col.ColumnName.ToLower = "Department".ToLower) Then
          tb_Delivery_Address_06.Text = item.DRow("Department").ToString
        ElseIf (col.ColumnName.ToLower = "BusinessTelephoneNumber".ToLower) Then
          ' The business number wins; it is written even when empty if no MobileTelephoneNumber
          ' column exists. With business "" and mobile "123", this branch writes nothing and the
          ' mobile branch below writes "123".
          If (item.DRow("BusinessTelephoneNumber").ToString.Length > 0 OrElse Not item.DRow.Table.Columns.Contains("MobileTelephoneNumber")) Then tb_Delivery_Address_07.Text = item.DRow("BusinessTelephoneNumber").ToString
        ElseIf (col.ColumnName.ToLower = "MobileTelephoneNumber".ToLower) Then
          If (item.DRow("BusinessTelephoneNumber").ToString.Length = 0) Then tb_Delivery_Address_07.Text = item.DRow("MobileTelephoneNumber").ToString
        End If
      Next
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
    End Try
  End Sub

  Private Sub dlgTnt_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
    Try
      ' Puts the cursor in the search box once the form is visible.
      tb_Search.Focus()
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
    End Try
  End Sub

  Private Function GetPdfFile(srcFile As String) As String
    Dim srcDir As String = Path.GetDirectoryName(srcFile)
    Dim srcFilename As String = Path.GetFileNameWithoutExtension(srcFile)
    Dim srcExt As String = Path.GetExtension(srcFile)
    Dim fileNr As Integer = 1
    Dim srcFileFilter As String = srcFilename + "_??.*"
    Dim srcFiles As New List(Of String)

    srcFiles.AddRange(Directory.GetFiles(srcDir, srcFileFilter, SearchOption.TopDirectoryOnly))
    If (srcFiles.Count > 0) Then
      Dim countMax As Integer = 0
      For Each countFile As String In srcFiles
        Dim countFilename As String = Path.GetFileNameWithoutExtension(countFile)
        Dim countPos As Integer = countFilename.LastIndexOfAny("_")
        If (countPos > -1) Then
          Dim countNrStr As String = countFilename.Substring(countPos + 1)
          Dim countNr As Integer = 0
          If (Integer.TryParse(countNrStr, countNr)) Then
            If (countNr > countMax) Then countMax = countNr
          End If
        End If
      Next
      If (countMax >= fileNr) Then fileNr = countMax + 1
    End If

    Dim resFileName As String = srcFilename + "_" + fileNr.ToString("00") + srcExt
    Return Path.Combine(srcDir, resFileName)
  End Function

  Private Function GetDicTxt() As Dictionary(Of String, String)
    Dim res As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

    For Each ctrl As Control In Panel1.Controls
      If (TypeOf ctrl Is TextBox AndAlso ctrl.Visible) Then res.Add(ctrl.Name, ctrl.Text)
    Next

    Return res
  End Function

  ''' <summary>
  ''' Looks up or creates one record per XML row, derives its target directory, finds the next free
  ''' file number there and returns the PDF target path; the list holds at most one entry.
  ''' </summary>
  Private Function GetPdfLstFiles() As List(Of String)
    Dim resFiles As New List(Of String)
    Dim dt As DataTable = Nothing
    Dim srcDirPepsFinally As String = Nothing
    Dim srcDirNcFinally As String = Nothing
    Dim resSubDir As String = Nothing
    Dim fileNr As Integer = 1
    Dim fileNrStr As String = ""
    Dim filenameFinally As String
    Dim resSubDirs As New List(Of String)
    Dim filenameCaqFormat As String = "00"
    Dim filenameCaqTotalWidth As String = "00"
    ' Bracketed placeholders are filled from matching columns of row 0, leaving [FileNo] for
    ' numbering. OrderNumber "4711" gives "4711_TNT_[FileNo].pdf"; a DBNull order number gives
    ' "_TNT_[FileNo].pdf".
    Dim filenamePattern As String = "[OrderNumber]_TNT_[FileNo].pdf"

    'Replace Pattern
    If (_dtX.Rows.Count > 0) Then
      For Each col As DataColumn In _dtX.Columns
        With _dtX.Rows(0)
          ' The placeholder match ignores case, so a column named "ordernumber" still fills
          ' [OrderNumber].
          If (filenamePattern.IndexOf(String.Format("[{0}]", col.ColumnName), StringComparison.CurrentCultureIgnoreCase) > -1) Then
            If (Not IsDBNull(.Item(col.ColumnName))) Then
              filenamePattern = Replace(filenamePattern, String.Format("[{0}]", col.ColumnName), .Item(col.ColumnName).ToString, 1, -1, CompareMethod.Text)
            Else
              filenamePattern = Replace(filenamePattern, String.Format("[{0}]", col.ColumnName), "", 1, -1, CompareMethod.Text)
            End If
          End If
        End With
      Next
    End If

    For Each dr As DataRow In _dtX.Rows
      ' When no record matches the row, a new key is requested, a row is added, and the query is
      ' repeated so dt holds the new record; if it is still empty the row is skipped.
      dt = clsGlobal.GetDataTableCaq(clsGlobal.Settings.CaqDataSource, clsGlobal.Settings.CaqInitialCatalog, clsGlobal.Settings.CaqUserId, clsGlobal.Settings.CaqPassword, clsGlobal.Settings.CaqFilter, dr)
      If (dt.Rows.Count = 0) Then
        Dim resCaqNewPk As String = clsGlobal.GetDataTableCaqPk(clsGlobal.Settings.CaqDataSource, clsGlobal.Settings.CaqInitialCatalog, clsGlobal.Settings.CaqUserId, clsGlobal.Settings.CaqPassword, clsGlobal.Settings.CaqFilenameTotalWidth)
        clsGlobal.GetDataTableCaqRowAdd(clsGlobal.Settings.CaqDataSource, clsGlobal.Settings.CaqInitialCatalog, clsGlobal.Settings.CaqUserId, clsGlobal.Settings.CaqPassword, resCaqNewPk, dr)
        dt = clsGlobal.GetDataTableCaq(clsGlobal.Settings.CaqDataSource, clsGlobal.Settings.CaqInitialCatalog, clsGlobal.Settings.CaqUserId, clsGlobal.Settings.CaqPassword, clsGlobal.Settings.CaqFilter, dr)
      End If

      If (dt.Rows.Count > 0) Then
        Dim srcDirPeps As String = dt.Rows(0).Item("PepsDirectory").ToString
        Dim srcDirNc As String = dt.Rows(0).Item("NcDirectory").ToString
        Dim srcDirType As Integer = CType(dt.Rows(0).Item("DirectoryType"), Integer)
        Dim srcFilename As String = CType(dt.Rows(0).Item("Filename"), String)
        ' With DirectoryType 1 the record's Filename is appended as a subfolder to both
        ' directories.
        If (srcDirType = 1) Then
          If (srcDirPeps.Length > 0) Then srcDirPeps = Path.Combine(srcDirPeps, srcFilename)
          If (srcDirNc.Length > 0) Then srcDirNc = Path.Combine(srcDirNc, srcFilename)
        End If

        clsGlobal.DirSubCreate(srcDirPeps, clsGlobal.Settings.CaqDirSubJob)
        clsGlobal.DirSubCreate(srcDirNc, clsGlobal.Settings.CaqDirSubNc)

        srcDirPepsFinally = srcDirPeps
        ' The optional CaqSubDir is appended, and the directory is created if missing because
        ' Directory.GetFiles below throws on a nonexistent directory.
        If (Not IsNothing(clsGlobal.Settings.CaqSubDir) AndAlso clsGlobal.Settings.CaqSubDir.Length > 0) Then
          srcDirPepsFinally = Path.Combine(srcDirPepsFinally, clsGlobal.Settings.CaqSubDir)
        End If
        If (Not (Directory.Exists(srcDirPepsFinally))) Then Directory.CreateDirectory(srcDirPepsFinally)

        ' The placeholder's index in the pattern is reused as the digit offset in found filenames,
        ' valid because the text before it is fixed. For "4711_TNT_[FileNo].pdf": index 9, filter
        ' "4711_TNT_??.pdf", existing "4711_TNT_03.pdf" gives Substring(9, 2) = "03", so fileNr
        ' becomes 4 and the name "4711_TNT_04.pdf".
        Dim fileNrPos As Integer = filenamePattern.IndexOf(String.Format("[{0}]", "FileNo"))
        If (fileNrPos > -1 And filenameCaqFormat.Length > 0) Then
          Dim srcFilterFileNo As String = Replace(filenamePattern, String.Format("[{0}]", "FileNo"), filenameCaqFormat.Replace("0", "?"), 1, -1, CompareMethod.Text)
          Dim srcFilesPeps As New List(Of String)
          srcFilesPeps.AddRange(Directory.GetFiles(srcDirPepsFinally, srcFilterFileNo, SearchOption.TopDirectoryOnly))
          ' When the pattern already ends in .pdf, both searches use the same filter and files are
          ' counted twice, which does not change the maximum.
          srcFilterFileNo = Path.ChangeExtension(srcFilterFileNo, ".pdf")
          srcFilesPeps.AddRange(Directory.GetFiles(srcDirPepsFinally, srcFilterFileNo, SearchOption.TopDirectoryOnly))
          If (srcFilesPeps.Count > 0) Then
            Dim countMax As Integer = 0
            For Each srcFilePeps As String In srcFilesPeps
              Dim filenamePart As String = Path.GetFileName(srcFilePeps)
              Dim fileNrFromFilenameStr As String = filenamePart.Substring(fileNrPos, filenameCaqFormat.Length)
              Dim fileNrFromFilename As Integer = 0
              If (Integer.TryParse(fileNrFromFilenameStr, fileNrFromFilename)) Then
                If (fileNrFromFilename > countMax) Then countMax = fileNrFromFilename
              End If
            Next
            ' fileNr is not reset between rows, so across several rows it only grows and ends one
            ' above the highest number found in any row's directory.
            If (countMax >= fileNr) Then fileNr = countMax + 1
          End If
          fileNrStr = fileNr.ToString(filenameCaqFormat)

          filenameFinally = Replace(filenamePattern, String.Format("[{0}]", "FileNo"), fileNrStr, 1, -1, CompareMethod.Text)
          If (Not resSubDirs.Contains(srcDirPepsFinally)) Then resSubDirs.Add(srcDirPepsFinally)
        Else
          ' Without a [FileNo] placeholder the filled pattern is used unchanged.
          filenameFinally = filenamePattern
          If (Not resSubDirs.Contains(srcDirPepsFinally)) Then resSubDirs.Add(srcDirPepsFinally)
        End If
      End If

    Next

    ' Only index 0 yields a path: the first distinct directory combined with the filename from the
    ' last row that had a record; the list stays empty when no row produced a record.
    For srcDirNr As Integer = 0 To resSubDirs.Count - 1
      If (srcDirNr = 0) Then
        Dim srcFilePeps As String = Path.Combine(resSubDirs(srcDirNr), filenameFinally)
        Dim srcResFilePdf As String = Path.ChangeExtension(filenameFinally, ".pdf")
        Dim srcFilePdf As String = Path.Combine(resSubDirs(srcDirNr), srcResFilePdf)
        resFiles.Add(srcFilePdf)
      End If
    Next

    Return resFiles

  End Function

  ''' <summary>
  ''' The settings dialog opens only when the entered password equals clsGlobal.AdminPassword; on OK
  ''' the settings are reloaded so later lookups use the new values.
  ''' </summary>
  Private Sub SettingsShow()
    Try
      If (clsGlobal.MyInputBoxPassword = clsGlobal.AdminPassword) Then
        Dim dlg As New dlgSettings
        If (dlg.ShowDialog(Me) = Windows.Forms.DialogResult.OK) Then
          clsGlobal.Settings.LoadSettings()
        End If
        ' Forms shown with ShowDialog are not disposed on close, so this is done explicitly.
        dlg.Dispose()
      End If
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
    End Try
  End Sub

  Private Function TntRun() As Boolean

    Try
      Dim TntDir As String = clsGlobal.Settings.TntDir
      If (Not Directory.Exists(TntDir)) Then
        MelneNor.MyMsgBox.Show("TNT-Speedbooking-Verzeichnis: '" + TntDir + "' fehlt!", MsgBoxStyle.Critical, Nothing)
        Return False
      End If

      Dim tntFile As String = Path.Combine(TntDir, "TNTSPEED.exe")
      If (Not File.Exists(tntFile)) Then
        MelneNor.MyMsgBox.Show("TNTSPEED.EXE-Datei: '" + tntFile + "' fehlt!", MsgBoxStyle.Critical, Nothing)
        Return False
      End If

      ' TntSpeedbookingShow blocks until the external program exits, so the PDF copy only happens
      ' afterwards.
      TntSpeedbookingShow(tntFile)
      TntPdfToCam()

      Return True
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
      Return False
    End Try

  End Function

  ''' <summary>
  ''' Reuses a running TNTSPEED process if one exists; otherwise it starts the exe and repeats
  ''' WaitForInputIdle until it returns True, so keystrokes are not sent before the window can take
  ''' input.
  ''' </summary>
  Private Sub TntSpeedbookingShow(ByRef tntFile As String)

    Dim p As Process = Nothing
    Dim proc() As Process = Process.GetProcessesByName("TNTSPEED")
    If proc.Length > 0 Then p = proc(0)

    If IsNothing(p) Then
      p = Process.Start(New ProcessStartInfo(tntFile))
      Do
        System.Console.Write("p.WaitForInputIdle: " & CStr(p.WaitForInputIdle()))
      Loop While Not p.WaitForInputIdle()
      System.Threading.Thread.Sleep(100)
    End If


    ' Both calls target the same window so it is in front before any keystroke; the short sleeps
    ' give it time to react.
    AppActivate(p.MainWindowTitle)
    SetForegroundWindow(p.MainWindowHandle)
    System.Threading.Thread.Sleep(100)

    ' After F2 the fields are filled strictly in tab order: each value, blank and fixed "DE" lands
    ' in the field reached by the preceding TABs. Adding or removing a single Send shifts every
    ' following value into the wrong field.
    SendKeys.Send("{F2}")
    System.Threading.Thread.Sleep(100)

    SendKeys.Send(" ")
    SendKeys.Send("{TAB}")
    ' ReplaceSpecialCharacter turns non-word characters into spaces, which also removes SendKeys
    ' control characters such as + ^ % ~ and braces; the second argument is typed instead when the
    ' cleaned text is empty.
    SendKeys.Send(ReplaceSpecialCharacter(tb_Delivery_Address_01.Text, "_"))
    SendKeys.Send("{TAB}")
    SendKeys.Send(ReplaceSpecialCharacter(tb_Delivery_Address_02.Text, "_"))
    SendKeys.Send("{TAB}")
    SendKeys.Send(" ")
    SendKeys.Send("{TAB}")
    SendKeys.Send("DE")
    SendKeys.Send("{TAB}")
    SendKeys.Send(ReplaceSpecialCharacter(tb_Delivery_Address_03.Text, 0))
    SendKeys.Send("{TAB}")
    SendKeys.Send(ReplaceSpecialCharacter(tb_Delivery_Address_04.Text, "_"))
    SendKeys.Send("{TAB}")
    SendKeys.Send(ReplaceSpecialCharacter(tb_Delivery_Address_05.Text, "_"))
    SendKeys.Send("{TAB}")
    SendKeys.Send(ReplaceSpecialCharacter(tb_Delivery_Address_06.Text, ""))
    SendKeys.Send("{TAB}")
    SendKeys.Send(ReplaceSpecialCharacter(tb_Delivery_Address_07.Text, "0"))
    SendKeys.Send("{TAB}")
    SendKeys.Send(" ")
    SendKeys.Send("{TAB}")
    SendKeys.Send(" ")
    SendKeys.Send("{TAB}")
    SendKeys.Send("{TAB}")
    SendKeys.Send(" ")
    SendKeys.Send("{TAB}")
    SendKeys.Send(ReplaceSpecialCharacter(tb_Sender_01.Text, "_"))
    SendKeys.Send("{TAB}")
    SendKeys.Send(ReplaceSpecialCharacter(tb_Sender_02.Text, "_"))
    SendKeys.Send("{TAB}")
    SendKeys.Send(" ")
    SendKeys.Send("{TAB}")
    SendKeys.Send("DE")
    SendKeys.Send("{TAB}")
    SendKeys.Send(ReplaceSpecialCharacter(tb_Sender_03.Text, "0"))
    SendKeys.Send("{TAB}")
    SendKeys.Send(ReplaceSpecialCharacter(tb_Sender_04.Text, "_"))
    SendKeys.Send("{TAB}")
    SendKeys.Send(ReplaceSpecialCharacter(tb_Sender_05.Text, "_"))
    SendKeys.Send("{TAB}")
    SendKeys.Send(ReplaceSpecialCharacter(tb_Sender_Account.Text, ""))
    SendKeys.Send("{TAB}")
    SendKeys.Send(ReplaceSpecialCharacter(tb_Sender_06.Text, "0"))
    SendKeys.Send("{TAB}")
    SendKeys.Send(CStr(clsGlobal.StA("TntKdNr", "TNT-KdNr")))
    SendKeys.Send("{TAB}")
    SendKeys.Send(" ")

    ' Two F10 presses with pauses move to the next input stage before the shipment fields are
    ' typed.
    SendKeys.Send("{F10}")
    System.Threading.Thread.Sleep(100)
    SendKeys.Send("{F10}")
    System.Threading.Thread.Sleep(100)

    ' F3 here and the MRN typed further down occur only together, keeping the later tab positions
    ' aligned whether or not an MRN is given.
    If (tb_MRN.Text.Length > 0) Then SendKeys.Send("{F3}")
    SendKeys.Send(ReplaceSpecialCharacter(tb_Description.Text, " "))
    SendKeys.Send("{TAB}")
    ' Fixed values are typed as given, then 13 TABs skip fields without entering anything.
    SendKeys.Send("1")
    SendKeys.Send("{TAB}")
    SendKeys.Send("1")
    SendKeys.Send("{TAB}")
    SendKeys.Send("60")
    SendKeys.Send("{TAB}")
    SendKeys.Send("30")
    SendKeys.Send("{TAB}")
    SendKeys.Send("15")
    SendKeys.Send("{TAB}")
    For i As Integer = 1 To 13
      SendKeys.Send("{TAB}")
    Next

    If (tb_MRN.Text.Length > 0) Then
      SendKeys.Send(ReplaceSpecialCharacter(tb_MRN.Text, " "))
      SendKeys.Send("{TAB}")
    End If
    SendKeys.Send(ReplaceSpecialCharacter(tb_Customer_Ref.Text, " "))
    SendKeys.Send("{TAB}")
    SendKeys.Send("{TAB}")
    SendKeys.Send(ReplaceSpecialCharacter(tb_Special.Text, " "))
    SendKeys.Send("{TAB}")

    ' Blocks the UI thread until the external process exits, whether it was started here or
    ' already running.
    p.WaitForExit()

  End Sub

  ''' <summary>
  ''' Umlauts and ß are transliterated first, then every character other than a letter, digit or
  ''' underscore becomes a space and the ends are trimmed. "Müller &amp; Co." becomes "Mueller
  ''' Co"; text reduced to nothing returns strDefault.
  ''' </summary>
  Private Function ReplaceSpecialCharacter(strSource As String, strDefault As String) As String
    Dim res As String
    res = strSource.Replace("ä", "ae")
    res = res.Replace("Ä", "Ae")
    res = res.Replace("ö", "oe")
    res = res.Replace("Ö", "Oe")
    res = res.Replace("ü", "ue")
    res = res.Replace("Ü", "Ue")
    res = res.Replace("ß", "ss")

    Dim regExp As String = "\W"
    res = Regex.Replace(res, regExp, " ")
    res = res.Trim
    If (res.Length = 0) Then res = strDefault
    Return res
  End Function

  ''' <summary>
  ''' Runs only if the external program left a PDF at the configured path. Copying never overwrites,
  ''' so an existing target throws; each failure is collected and the remaining targets are still
  ''' tried, then all errors are shown in one message.
  ''' </summary>
  Private Sub TntPdfToCam()

    If (File.Exists(_pdfFile)) Then


      Dim resFiles As List(Of String) = GetPdfLstFiles()
      Dim errSb As New StringBuilder
      For Each resFile As String In resFiles
        Try
          File.Copy(_pdfFile, resFile, False)
        Catch ex As Exception
          errSb.AppendLine("- " + resFile + " (" + ex.Message + ")")
          errSb.AppendLine("")
        End Try
      Next
      If (errSb.Length > 0) Then MelneNor.MyMsgBox.Show(errSb.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
    End If

  End Sub

#End Region


End Class
