' Opens and tracks the form's child dialogs: a CAM/CAD log viewer and three selection dialogs,
' each kept as a single instance in a field. The selection dialogs' fields are cleared when they
' close, so the next Show call builds a new one. The class also runs a modal pre-filter dialog, a
' polling timer that applies a database-dependent grid filter, and a handler that rebuilds grid
' column filters from stored RowFilter/ColumnFilter/FilterCondition rows. The multi-program-call
' functions work out the next number from NCDATA and write a number or a semicolon list back to
' the active grid row, in both the database and the bound DataRow. Most methods show exceptions in
' a critical message box instead of rethrowing, while the two timer handlers swallow them.
Imports System.Data.Common
Imports MelneNor
Imports JalleLia
Imports BrariTro
Imports Infragistics.Win.UltraWinGrid
Imports EvteVik
Imports GalsaRen
Imports PrilaTix

Partial Public Class frmData
  Inherits System.Windows.Forms.Form
  Implements PluginIface.IFrmData

  ''' <summary>
  ''' Keeps at most one log dialog: if it already exists it is brought to the front, otherwise it is
  ''' created owned by this form.
  ''' </summary>
  Public Sub CamCadLogShow()
    Try
      If _DlgCamCadLog Is Nothing Then
        _DlgCamCadLog = New dlgCamCadLog
        ' An empty Tag tells CamCadLogUpdate that no log file is current yet, so its first call
        ' picks the first matching file.
        _DlgCamCadLog.Tag = String.Empty
        _DlgCamCadLog.Owner = Me
        _DlgCamCadLog.Show()
      Else
        _DlgCamCadLog.Activate()
        _DlgCamCadLog.Focus()
      End If
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub 'CamCadLogShow

  ''' <summary>
  ''' With an empty filename, each call steps the dialog to the next log file among the job's files
  ''' and remembers it in Tag. For example, with two matching files A and B and an empty Tag the
  ''' first call shows A and the next call shows the key after A via GetDicNextKey.
  ''' </summary>
  Public Sub CamCadLogUpdate(ByVal strFullFilename As String, ByVal strMachine As String, ByVal bolIsMultiProgramCallFilename As Boolean)
    Try
      ' Does nothing while the dialog is not open, so callers can call this without checking
      ' first.
      If _DlgCamCadLog Is Nothing Then
        Exit Sub
      End If

      If strFullFilename.Length = 0 Then
        If _objCamData IsNot Nothing Then
          If _objCamFiles Is Nothing Then
            ' _objCamFiles is loaded lazily and is checked again afterwards because GetCamFiles
            ' may leave it Nothing.
            GetCamFiles()
          End If
          If Not IsNothing(_objCamFiles) Then
            Dim strLikePattern = "*" & clsCamCadLog.Extension
            Dim dic = _objCamFiles.GetdicFileLikeSort(strLikePattern, False)
            If dic.Count > 0 Then
              ' If the remembered file is no longer among the keys, for example a name derived
              ' from the job file, the cycle restarts at the first entry.
              If _DlgCamCadLog.Tag.ToString.Length = 0 OrElse dic.ContainsKey(_DlgCamCadLog.Tag) = False Then
                strFullFilename = dic.First.Value.FullName
              Else
                strFullFilename = CamFiles.GetDicNextKey(dic, _DlgCamCadLog.Tag)
              End If
              _DlgCamCadLog.Tag = strFullFilename
            Else
              ' With no log files present, the log name is derived from the job file path by
              ' swapping its extension, and that file need not exist.
              strFullFilename = _objCamData.GetFile("FullFileJob")
              strFullFilename = IO.Path.ChangeExtension(strFullFilename, clsCamCadLog.Extension)
              _DlgCamCadLog.Tag = strFullFilename
            End If
          Else
            ' The filename stays empty here and is still passed to the dialog as LogFile.
            _DlgCamCadLog.Tag = ""
          End If
        Else
          _DlgCamCadLog.Tag = ""
        End If
      Else
        ' An explicit filename only has its extension replaced, so "part.nc" becomes "part" plus
        ' the log extension. Tag is not updated in this branch.
        strFullFilename = IO.Path.ChangeExtension(strFullFilename, clsCamCadLog.Extension)
      End If

      ' An empty machine falls back to the machine of the loaded CAM files and stays empty if
      ' those cannot be loaded.
      If strMachine.Length = 0 Then
        If _objCamFiles Is Nothing Then
          GetCamFiles()
        End If

        If Not IsNothing(_objCamFiles) Then
          strMachine = _objCamFiles.Machine
        End If
      End If

      _DlgCamCadLog.LogFile = strFullFilename
      _DlgCamCadLog.Machine = strMachine
      _DlgCamCadLog.IsMultiProgramCallFilename = bolIsMultiProgramCallFilename
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub 'CamCadLogUpdate

  Private Sub CamCadLogOfdCad()
    Try
      If _DlgCamCadLog Is Nothing Then
        Exit Sub
      End If

      ' OfdCad is called only while the dialog holds no CAD files.
      If _DlgCamCadLog.GetCadFilesCount = 0 Then
        _DlgCamCadLog.OfdCad()
      End If
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub 'CamCadLogOfdCad

  ''' <summary>
  ''' Clearing the owner and the field on close makes the next NstAsmSelShow create a fresh dialog
  ''' instead of touching a closed one.
  ''' </summary>
  Private Sub _DlgNstAsmSel_FormClosing(ByVal sender As System.Object, _
                                        ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles _DlgNstAsmSel.FormClosing
    Try
      _DlgNstAsmSel.Owner = Nothing
      _DlgNstAsmSel = Nothing

    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>
  ''' Same single-instance pattern as the log dialog, which relies on the FormClosing handler above
  ''' to reset the field.
  ''' </summary>
  Public Sub NstAsmSelShow()
    Try
      If _DlgNstAsmSel Is Nothing Then
        _DlgNstAsmSel = New dlgNstAsmSel
        _DlgNstAsmSel.Owner = Me
        _DlgNstAsmSel.Show()
      Else
        _DlgNstAsmSel.Activate()
        _DlgNstAsmSel.Focus()
      End If
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>
  ''' Resets the field on close so NstOrdSelShow recreates the dialog.
  ''' </summary>
  Private Sub _DlgNstOrdSel_FormClosing(ByVal sender As System.Object, _
                                        ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles _DlgNstOrdSel.FormClosing
    Try
      _DlgNstOrdSel.Owner = Nothing
      _DlgNstOrdSel = Nothing

    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  Public Sub NstOrdSelShow()
    Try
      If _DlgNstOrdSel Is Nothing Then
        _DlgNstOrdSel = New dlgNstOrdSel
        _DlgNstOrdSel.Owner = Me
        _DlgNstOrdSel.Show()
      Else
        _DlgNstOrdSel.Activate()
        _DlgNstOrdSel.Focus()
      End If
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>
  ''' Resets the field on close so NstPrtSelShow recreates the dialog.
  ''' </summary>
  Private Sub _DlgNstPrtSel_FormClosing(ByVal sender As System.Object, _
                                        ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles _DlgNstPrtSel.FormClosing
    Try
      _DlgNstPrtSel.Owner = Nothing
      _DlgNstPrtSel = Nothing

    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  Public Sub NstPrtSelShow()
    Try
      If _DlgNstPrtSel Is Nothing Then
        _DlgNstPrtSel = New dlgNstPrtSel
        _DlgNstPrtSel.Owner = Me
        _DlgNstPrtSel.Show()
      Else
        _DlgNstPrtSel.Activate()
        _DlgNstPrtSel.Focus()
      End If
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>
  ''' Copies the four pre-filter settings into a modal dialog and writes them back, then reloads the
  ''' data, only when OK is pressed. On cancel the settings and the loaded data stay as they were.
  ''' </summary>
  Public Sub PreFilterDlgShow()
    Try
      Dim dlg As New dlgPreFilter
      dlg.PreFilterMode = _PreFilterMode
      dlg.PreFilterXDaysAgo = _PreFilterXDaysAgo
      dlg.PreFilterLastX = _PreFilterLastX
      dlg.PreFilterFirtsX = _PreFilterFirtsX
      If dlg.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
        _PreFilterMode = dlg.PreFilterMode
        _PreFilterXDaysAgo = dlg.PreFilterXDaysAgo
        _PreFilterLastX = dlg.PreFilterLastX
        _PreFilterFirtsX = dlg.PreFilterFirtsX
        DataLoad()
      End If
      ' Forms shown with ShowDialog are not disposed on close, so this is done explicitly.
      dlg.Dispose()
      dlg = Nothing
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>
  ''' Takes the database name from the connection's initial catalog, or for a file-based source from
  ''' its file name, so "C:\data\shop.mdb" gives "shop". The SAP filter is applied only when that
  ''' name matches _SapDbs.
  ''' </summary>
  Private Sub SapFilter()
    Try
      Dim strDb = _dbDc.InitialCatalog
      If strDb.Length = 0 Then
        strDb = IO.Path.GetFileNameWithoutExtension(_dbDc.DataSourceFile)
      End If

      If MelneNor.Text.StrContainsVal(strDb, _SapDbs) Then
        clsSap.SapFilter(UltraGrid1, Me)
      End If

    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  Private Sub TimerWebBrowser_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TimerWebBrowser.Tick
    Try
      ' Stops the timer it came from, making it a one-shot that returns focus to the grid.
      CType(sender, Timer).Stop()
      UltraGrid1.Focus()
    Catch ex As Exception
    End Try
  End Sub

  Private Sub TimerSap_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TimerSap.Tick
    Try
      ' Stopping during the work keeps ticks from overlapping while SapFilter runs.
      Me.TimerSap.Stop()

      SapFilter()

    Catch ex As Exception
    Finally
      ' Restarting in Finally keeps the polling going even after an error, which is swallowed.
      Me.TimerSap.Start()
    End Try
  End Sub

  Private Sub _CtlRowFilter_FilterApply(ByVal sender As Object, ByVal e As Camman.RowFilterApplyEventArgs) Handles _CtlRowFilter.FilterApply
    Try
      ' Looks up the chosen filter by its primary key and ignores unknown IDs.
      Dim drRowFilter As DataRow = _DsRowFilter.Tables("RowFilter").Rows.Find(e.ID)
      If drRowFilter Is Nothing Then
        Exit Sub
      End If

      ' Pending edits are pushed and saved first. If the save reports zero or fewer rows the
      ' filter is not applied, so unsaved changes are not hidden by refiltering.
      UpdateDataRow()

      If GetDataRowIsEdit() Then
        If DataUpdate() <= 0 Then
          Exit Sub
        End If
      End If

      UGrid.ClearAllFilters(UltraGrid1)

      ' Each ColumnFilter child row names one column of band 0 and holds its FilterCondition rows.
      With drRowFilter.GetChildRows("FK_ColumnFilter_RowFilter")
        For Each dr As DataRow In .ToArray

          Dim ug_col As UltraGridColumn = UltraGrid1.DisplayLayout.Bands(0).Columns.Item(dr.Item("ColumnKey"))
          Dim ug_colfilter As ColumnFilter = UltraGrid1.DisplayLayout.Bands(0).ColumnFilters(ug_col.Key)

          Dim ugfc_filterCell As UltraGridFilterCell = CType(UltraGrid1.DisplayLayout.Rows.FilterRow.Cells(ug_col.Key), UltraGridFilterCell)

          ' The stored operator value is cast to the grid enum and decides how that column's
          ' conditions combine.
          ug_colfilter.LogicalOperator = CType(dr.Item("LogicalOperator"), FilterLogicalOperator)

          For Each rowCondition As DataRow In dr.GetChildRows("FK_FilterCondition_ColumnFilter")
            Dim col_filtercondition As FilterCondition

            ' CompareValue is converted to the column's type so comparisons are typed. An
            ' unparsable date becomes the current time and an unparsable number becomes 0, so
            ' "abc" on an Integer column filters against 0.
            If ug_col.DataType Is GetType(Date) Then
              Dim dteValue As Date
              If Date.TryParse(rowCondition.Item("CompareValue"), dteValue) = False Then
                dteValue = Now
              End If
              col_filtercondition = New FilterCondition(ug_col, rowCondition.Item("ComparisionOperator"), dteValue)
            ElseIf ug_col.DataType Is GetType(Short) Then
              Dim value As Short
              If Short.TryParse(rowCondition.Item("CompareValue"), value) = False Then
                value = 0
              End If
              col_filtercondition = New FilterCondition(ug_col, rowCondition.Item("ComparisionOperator"), value)
            ElseIf ug_col.DataType Is GetType(Integer) Then
              Dim value As Integer
              If Integer.TryParse(rowCondition.Item("CompareValue"), value) = False Then
                value = 0
              End If
              col_filtercondition = New FilterCondition(ug_col, rowCondition.Item("ComparisionOperator"), value)
            ElseIf ug_col.DataType Is GetType(Double) Then
              Dim value As Double
              If Double.TryParse(rowCondition.Item("CompareValue"), value) = False Then
                value = 0
              End If
              col_filtercondition = New FilterCondition(ug_col, rowCondition.Item("ComparisionOperator"), value)
            Else
              ' Columns of other types get the stored value unchanged.
              col_filtercondition = New FilterCondition(ug_col, rowCondition.Item("ComparisionOperator"), rowCondition.Item("CompareValue"))
            End If

            ug_colfilter.FilterConditions.Add(col_filtercondition)

          Next
        Next
      End With

      ' Refreshing the filter row makes the grid's filter cells show the rebuilt conditions.
      UltraGrid1.DisplayLayout.Rows.FilterRow.Refresh()

      FilterRowApply(True)

    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>
  ''' Returns the next program-call value as text, or "" when there is no active data row, no field
  ''' is configured or an error occurs. A format containing "$(" is treated as a template and
  ''' resolved by ReplaceParamsDb. Otherwise the result is MAX(field)+1 over NCDATA, never below the
  ''' start setting. For example, MAX 41 with start 1 and format "0000" gives "0042".
  ''' </summary>
  Public Function MultiProgramCallGetFilename() As String
    Try
      Dim ugr As UltraGridRow = UltraGrid1.ActiveRow
      If ugr Is Nothing Then Return ""
      If ugr.IsDataRow = False Then Return ""
      Dim strFileBase As String = ugr.Cells("Filename").Value
      Dim lngStart As Long = StA("MultiProgramCallStart", 1)
      Dim strFormat As String = StA("MultiProgramCallFormat", "")
      Dim strField As String = StA("MultiProgramCallField", "")
      If strField.Length = 0 Then
        Return ""
      End If

      If strFormat.IndexOf("$(") > -1 Then
        Return objCamData.ReplaceParamsDb(strFormat, True)
      End If

      ' Uses its own connection from the provider factory, which the Using block disposes.
      Using DbCnnMax As DbConnection = _pf.CreateConnection
        DbCnnMax.ConnectionString = _cnnStr
        If DbCnnMax.State = ConnectionState.Closed Then
          DbCnnMax.Open()
        End If

        Dim DbCmdMax As DbCommand = DbCnnMax.CreateCommand
        DbCmdMax.CommandText = String.Format("SELECT MAX({0}) as MAXVAL FROM NCDATA WHERE NOT({0} IS NULL)", strField)
        clsDbPf.CommandFix(DbCmdMax)
        Dim objValue As Object = DbCmdMax.ExecuteScalar
        Dim lngOut As Long = 0

        ' An empty table or a column with only nulls gives DBNull, so lngOut stays 0 and is raised
        ' to the start value.
        If IsDBNull(objValue) = False Then
          lngOut = Val(objValue)
          lngOut = lngOut + 1
        End If

        If lngOut < lngStart Then
          lngOut = lngStart
        End If

        If DbCnnMax.State = ConnectionState.Open Then
          DbCnnMax.Close()
        End If
        If strFormat.Length = 0 Then
          Return CStr(lngOut)
        End If

        ' The format is a .NET numeric format string applied to the Long.
        Return lngOut.ToString(strFormat)
      End Using
    Catch ex As Exception
      MsgBox(ex.Message, MsgBoxStyle.Critical)
      Return ""
    End Try
  End Function

  ''' <summary>
  ''' Stores the numeric base name of strFullFile in the configured field of the active row when it
  ''' is at least the next program-call value. It returns True when there is nothing to do and False
  ''' for a read-only database, no active data row or an error. With a next value of 42, "0045.nc"
  ''' stores 45 and "0040.nc" is skipped.
  ''' </summary>
  Private Function MultiProgramCallFilenameUpdate(strFullFile As String) As Boolean
    Try
      If clsGlobal.IsDbReadOnly Then
        Return False
      End If

      Dim ugr As UltraGridRow = UltraGrid1.ActiveRow
      If ugr Is Nothing Then Return False
      If ugr.IsDataRow = False Then Return False

      Dim dr As DataRow = CType(ugr.ListObject, DataRowView).Row

      Dim strFile As String = dr.Item("Filename")
      Dim strField As String = StA("MultiProgramCallField", "")
      If strField.Length = 0 Then
        Return True
      End If
      ' Val turns the "" returned on failure into 0, so any non-negative numeric name then passes
      ' the check below.
      Dim lngNewProgramCall As Integer = Val(MultiProgramCallGetFilename)

      Dim strFilename As String = System.IO.Path.GetFileNameWithoutExtension(strFullFile)
      Dim lngNewValue As Integer = 0
      If Integer.TryParse(strFilename, lngNewValue) = False Then
        Return True
      End If

      If lngNewValue < lngNewProgramCall Then
        Return True
      End If


      Dim intResult As Long
      ' The inner Try/Finally closes the shared DbCnn even when the update throws, and the outer
      ' Catch then reports the error.
      Try
        If DbCnn.State = ConnectionState.Closed Then
          DbCnn.Open()
        End If
        Dim cmd As DbCommand = DbCnn.CreateCommand
        cmd.CommandText = String.Format("UPDATE NCDATA SET {0}=@{0} WHERE FILENAME=@FILENAME", strField)
        cmd.Parameters.Add(clsDbPf.CreateParameter(_dbDc.Pf, "@" & strField, lngNewValue))
        cmd.Parameters.Add(clsDbPf.CreateParameter(_dbDc.Pf, "@FILENAME", DbType.String, 225, strFile))
        clsDbPf.CommandFix(cmd)
        intResult = cmd.ExecuteNonQuery
      Finally
        If DbCnn.State = ConnectionState.Open Then
          DbCnn.Close()
        End If
      End Try

      ' Mirrors the saved value into the bound row. AcceptChanges marks it unchanged, so a later
      ' save does not write it again, but it also accepts any other pending edits in that row.
      dr.Item(strField) = lngNewValue
      dr.AcceptChanges()

      Return True
    Catch ex As Exception
      MsgBox(ex.Message, MsgBoxStyle.Critical)
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Adds the base name of strFullFile to the semicolon list in the configured values field, only
  ''' when the file name matches the extension pattern setting. It returns False when a setting is
  ''' empty, the name does not match, or no database row was updated.
  ''' </summary>
  Private Function MultiProgramCallFilenamesUpdate(strFullFile As String) As Boolean
    Try
      If clsGlobal.IsDbReadOnly Then
        Return False
      End If

      Dim ugr As UltraGridRow = UltraGrid1.ActiveRow
      If ugr Is Nothing Then Return False
      If ugr.IsDataRow = False Then Return False

      Dim dr As DataRow = CType(ugr.ListObject, DataRowView).Row

      Dim strFilename As String = dr.Item("Filename")
      Dim strField As String = StA("MultiProgramCallValuesField", "")
      Dim strFieldExts As String = StA("MultiProgramCallValuesFieldExts", "")
      If strField.Length = 0 Then
        Return False
      End If
      If strFieldExts.Length = 0 Then
        Return False
      End If

      Dim strFile As String = System.IO.Path.GetFileName(strFullFile)
      If Not MelneNor.Text.StrLikeVal(strFile, strFieldExts) Then
        Return False
      End If

      strFile = System.IO.Path.GetFileNameWithoutExtension(strFullFile)

      ' A null field becomes "", whose split gives one empty entry that RemoveAll drops.
      Dim strValue As String = NZ(dr.Item(strField), "")
      Dim lst As New List(Of String)
      lst.AddRange(strValue.Split(";"c))
      lst.Add(strFile)
      lst.RemoveAll(Function(str) String.IsNullOrEmpty(str))
      ' Removing duplicates and sorting keeps the list stable: "B;A" plus file "C" gives "A;B;C",
      ' and adding "A" again leaves it unchanged.
      lst = lst.Distinct.ToList
      lst.Sort()
      strValue = NZ(Join(lst.ToArray, ";"), "")


      Dim intResult As Long
      Try
        If DbCnn.State = ConnectionState.Closed Then
          DbCnn.Open()
        End If
        Dim cmd As DbCommand = DbCnn.CreateCommand
        cmd.CommandText = String.Format("UPDATE NCDATA SET {0}=@{0} WHERE FILENAME=@FILENAME", strField)
        cmd.Parameters.Add(clsDbPf.CreateParameter(_dbDc.Pf, "@" & strField, strValue))
        cmd.Parameters.Add(clsDbPf.CreateParameter(_dbDc.Pf, "@FILENAME", DbType.String, 225, strFilename))
        clsDbPf.CommandFix(cmd)
        intResult = cmd.ExecuteNonQuery
      Finally
        If DbCnn.State = ConnectionState.Open Then
          DbCnn.Close()
        End If
      End Try

      ' The bound row gets the new list even when no database row matched, in which case the
      ' function still returns False.
      dr.Item(strField) = strValue
      dr.AcceptChanges()

      If intResult = 0 Then
        Return False
      End If

      Return True
    Catch ex As Exception
      MsgBox(ex.Message, MsgBoxStyle.Critical)
      Return False
    End Try
  End Function

End Class
