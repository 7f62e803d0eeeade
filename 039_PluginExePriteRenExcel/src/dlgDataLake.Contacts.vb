' Lets the user edit three contact rows in the Outlook grid, then writes any changed contacts and
' the combined e-mail list back to the NCDATA record for the current file. UpdateNcData reads rows
' 0 to 2 of _dtOutlook in fixed roles, compares them with the values the form holds, and updates
' only the columns that differ, inside a transaction. After a commit it mirrors the same changes
' into _dtD. The grid handlers keep those three leading rows in place: deleting one only blanks
' it, and the copy buttons duplicate one contact row into a later one. OutlookRun builds an unsent
' Outlook mail from the _dtOutlook rows that have an address.
Imports MelneNor.Common
Imports BrariTro

Partial Public Class dlgDataLake
    Inherits System.Windows.Forms.Form

  ''' <summary>
  ''' Writes the changed contact fields for _strFilename to NCDATA and to _dtD. Row 0 of _dtOutlook
  ''' feeds Adresstext, row 1 feeds ElecTranslMode and row 2 feeds ElecFamily. Nothing is written
  ''' when no field differs.
  ''' </summary>
  Private Sub UpdateNcData()
    Dim strEmail As String
    Dim strElecFamily As String
    Dim sMailRemove As String
    Dim maxRows As Integer
    Dim strAdresstext As String
    Dim strElecTranslMode As String
    Dim strCnnStr As String
    Dim cDA As BrariTroCls
    Dim oSQLCon As Common.DbConnection = Nothing
    Dim sSQL As String
    Dim cmdDb As Common.DbCommand = Nothing
    Dim oSQLTrans As Common.DbTransaction = Nothing
    Dim s1 As List(Of String)
    Dim s2 As List(Of String)
    Dim txtDelta As Text.StringBuilder
    Dim bCommitted As Boolean = False

    Try
      ' With no file name there is no record to match, and the Finally block still runs with every
      ' handle left as Nothing.
      If _strFilename.Length = 0 Then Exit Sub
      strEmail = ""
      strAdresstext = ""
      strElecTranslMode = ""
      strElecFamily = ""
      sMailRemove = ""

      maxRows = _dtOutlook.Rows.Count

      ' Slot 0 of _lstEmail is made to exist, as an empty string if needed, so slots 1 to 3 can
      ' hold the addresses of rows 0 to 2. With an empty list and two rows, the list becomes "",
      ' address of row 0, address of row 1.
      If _lstEmail.Count < 1 Then _lstEmail.Add("")
      If maxRows >= 1 Then
        strAdresstext = CStr(NZ(_dtOutlook.Rows(0)("Value"), ""))
        sMailRemove = CStr(NZ(_dtOutlook.Rows(0)("SMTPAddress"), ""))
        If _lstEmail.Count < 2 Then
          _lstEmail.Add(sMailRemove)
        Else
          _lstEmail(1) = sMailRemove
        End If

      End If
      If maxRows >= 2 Then
        strElecTranslMode = CStr(NZ(_dtOutlook.Rows(1)("Value"), ""))
        sMailRemove = CStr(NZ(_dtOutlook.Rows(1)("SMTPAddress"), ""))
        If _lstEmail.Count < 3 Then
          _lstEmail.Add(sMailRemove)
        Else
          _lstEmail(2) = sMailRemove
        End If
      End If
      If maxRows >= 3 Then
        strElecFamily = CStr(NZ(_dtOutlook.Rows(2)("Value"), ""))
        sMailRemove = CStr(NZ(_dtOutlook.Rows(2)("SMTPAddress"), ""))
        If _lstEmail.Count < 4 Then
          _lstEmail.Add(sMailRemove)
        Else
          _lstEmail(3) = sMailRemove
        End If
      End If

      ' The combined list is compared as one string with _strEmail below.
      strEmail = clsGlobal.StringFromList(_lstEmail)

      s1 = New List(Of String)
      s2 = New List(Of String)
      txtDelta = New Text.StringBuilder

      ' Each changed field adds a "Col=@Col" piece to s1 and its bare name to s2 in the same
      ' order. txtDelta gets a label, then the new value, then the old one.
      If strAdresstext <> _strAdresstext Then
        s1.Add(String.Format("{0}=@{0}", "Adresstext"))
        s2.Add("Adresstext")
        txtDelta.AppendLine("Besteller:")
        txtDelta.AppendLine(strAdresstext)
        txtDelta.AppendLine(_strAdresstext)
      End If

      If strElecTranslMode <> _strElecTranslMode Then
        s1.Add(String.Format("{0}=@{0}", "ElecTranslMode"))
        s2.Add("ElecTranslMode")
        txtDelta.AppendLine("Techn.Ansp.:")
        txtDelta.AppendLine(strElecTranslMode)
        txtDelta.AppendLine(_strElecTranslMode)
      End If

      If strElecFamily <> _strElecFamily Then
        s1.Add(String.Format("{0}=@{0}", "ElecFamily"))
        s2.Add("ElecFamily")
        txtDelta.AppendLine("Abliefern an:")
        txtDelta.AppendLine(strElecFamily)
        txtDelta.AppendLine(_strElecFamily)
      End If

      ' The e-mail list is written only when a target column is configured. That column name is
      ' used both as the SQL column and as the parameter name.
      If strEmail <> _strEmail And (clsGlobal.Settings.SmtpEmailToCamFld.Length > 0) Then
        s1.Add(String.Format("{0}=@{0}", clsGlobal.Settings.SmtpEmailToCamFld))
        s2.Add(clsGlobal.Settings.SmtpEmailToCamFld)
        txtDelta.AppendLine("Email:")
        txtDelta.AppendLine(strEmail)
        txtDelta.AppendLine(_strEmail)
      End If


      ' No differences means no connection is opened.
      If s1.Count = 0 Then Exit Sub
      strCnnStr = CStr(clsGlobal.StACam("DcCnn", ""))
      cDA = New BrariTroCls(strCnnStr)
      cDA.Init()
      oSQLCon = cDA.Pf.CreateConnection
      oSQLCon.ConnectionString = cDA.CnnStr

      ' If only ElecFamily changed, this gives "UPDATE NCDATA SET ElecFamily=@ElecFamily WHERE
      ' Filename=@Filename".
      sSQL = "UPDATE NCDATA SET " & String.Join(", ", s1.ToArray) & " WHERE Filename=@Filename"

      cmdDb = Nothing
      oSQLTrans = Nothing

      If oSQLCon.State = ConnectionState.Closed Then oSQLCon.Open()
      cmdDb = oSQLCon.CreateCommand
      cmdDb.CommandText = sSQL

      ' Select Case checks the cases in order. If the configured e-mail column matched one of the
      ' literal names, that earlier case would supply the parameter.
      For Each s In s2

        Select Case s

          Case "Adresstext"
            ' An empty value is stored as DBNull. Otherwise the value goes through SubstringTrim
            ' with the same 255 limit as the parameter size; the two ElecTransl/ElecFamily fields
            ' use 50.
            cmdDb.Parameters.Add(clsDbPf.CreateParameter(cmdDb, "@" & s, DbType.String, 255, IIf(strAdresstext.Length = 0, DBNull.Value, MelneNor.Text.SubstringTrim(strAdresstext, 0, 255))))

          Case "ElecTranslMode"
            cmdDb.Parameters.Add(clsDbPf.CreateParameter(cmdDb, "@" & s, DbType.String, 50, IIf(strElecTranslMode.Length = 0, DBNull.Value, MelneNor.Text.SubstringTrim(strElecTranslMode, 0, 50))))

          Case "ElecFamily"
            cmdDb.Parameters.Add(clsDbPf.CreateParameter(cmdDb, "@" & s, DbType.String, 50, IIf(strElecFamily.Length = 0, DBNull.Value, MelneNor.Text.SubstringTrim(strElecFamily, 0, 50))))

          Case clsGlobal.Settings.SmtpEmailToCamFld
            cmdDb.Parameters.Add(clsDbPf.CreateParameter(cmdDb, "@" & s, DbType.String, 255, IIf(strEmail.Length = 0, DBNull.Value, MelneNor.Text.SubstringTrim(strEmail, 0, 255))))

        End Select
      Next

      ' The file name parameter is added last, after the SET parameters, so it follows them in the
      ' same order the placeholders appear in the SQL.
      cmdDb.Parameters.Add(clsDbPf.CreateParameter(cmdDb, "@Filename", DbType.String, 250, _strFilename))
      clsDbPf.CommandFix(cmdDb)

      ' The transaction starts only after the command is fully built, so a failure while adding
      ' parameters never leaves a transaction open.
      oSQLTrans = oSQLCon.BeginTransaction
      cmdDb.Transaction = oSQLTrans

      Try

        cmdDb.ExecuteNonQuery()

        oSQLTrans.Commit()
        ' The flag stops a rollback from being attempted on a transaction that is already
        ' committed if updating _dtD fails afterwards.
        bCommitted = True

        ' _dtD gets the same field-by-field conditions as the SQL, so it matches what was written.
        For Each drD As DataRow In _dtD.Rows

          If strAdresstext <> _strAdresstext Then drD("Adresstext") = strAdresstext
          If strElecTranslMode <> _strElecTranslMode Then drD("ElecTranslMode") = strElecTranslMode
          If strElecFamily <> _strElecFamily Then drD("ElecFamily") = strElecFamily
          If strEmail <> _strEmail And (clsGlobal.Settings.SmtpEmailToCamFld.Length > 0) Then drD(clsGlobal.Settings.SmtpEmailToCamFld) = strEmail
        Next

        ' Accepting the changes keeps these copied values from showing up as pending edits in
        ' _dtD.
        _dtD.AcceptChanges()

      Catch ex As Exception
        If Not bCommitted Then oSQLTrans.Rollback()
        Throw
      End Try

      If oSQLCon.State = ConnectionState.Open Then
        oSQLCon.Close()
      End If

    Catch ex As Exception
      Throw
    Finally
      ' The handles are disposed in reverse order of creation. Each one is checked because an
      ' early exit or failure can leave any of them as Nothing.
      If oSQLTrans IsNot Nothing Then oSQLTrans.Dispose()
      If cmdDb IsNot Nothing Then cmdDb.Dispose()
      If oSQLCon IsNot Nothing Then oSQLCon.Dispose()
    End Try

  End Sub

  ''' <summary>
  ''' Takes over deletion from the grid, which is cancelled up front. After the user confirms, each
  ''' of the first three rows is blanked and any later row is removed.
  ''' </summary>
  Private Sub UltraGrid2_BeforeRowsDeleted(sender As Object, e As Infragistics.Win.UltraWinGrid.BeforeRowsDeletedEventArgs) Handles UltraGrid2.BeforeRowsDeleted
    Dim g As Infragistics.Win.UltraWinGrid.UltraGrid
    Dim sMsg As String
    Dim rows() As Infragistics.Win.UltraWinGrid.UltraGridRow

    Try
      e.Cancel = True
      g = CType(sender, Infragistics.Win.UltraWinGrid.UltraGrid)
      sMsg = Nothing
      If g.Selected.Rows.Count = 1 Then
        ' The singular text is used for exactly one selected row and the plural text otherwise.
        sMsg = clsGlobal.Rm.GetString("msg_DataRowDelete", "Wollen Sie {0} Datensatz löschen?", {g.Selected.Rows.Count})
      Else
        sMsg = clsGlobal.Rm.GetString("msg_DataRowsDelete", "Wollen Sie {0} Datensätze löschen?", {g.Selected.Rows.Count})
      End If
      If MelneNor.MyMsgBox.Show(sMsg, MsgBoxStyle.YesNo Or MsgBoxStyle.Question,
                              clsGlobal.Rm.GetString("Msg_Question", "Frage")) = MsgBoxResult.No Then Exit Sub

      ' Selected rows are sorted and then walked in reverse. Higher list indexes are deleted
      ' first, so the indexes of rows still waiting keep their positions.
      g.Selected.Rows.Sort()
      ReDim rows(g.Selected.Rows.Count - 1)
      g.Selected.Rows.CopyTo(rows, 0)

      'each selected row of the grid is cast to a datarowview and then to a datarow
      For Each rowLoop As Infragistics.Win.UltraWinGrid.UltraGridRow In rows.Reverse
        Dim row As DataRow

        row = CType(CType(rowLoop.ListObject, DataRowView).Row, DataRow)
        ' Rows 0 to 2 are the fixed contact roles read by UpdateNcData, so they are cleared rather
        ' than deleted.
        If rowLoop.ListIndex < 3 Then
          row("Value") = DBNull.Value
          row("Department") = DBNull.Value
          row("Firstname") = DBNull.Value
          row("Lastname") = DBNull.Value
          row("BusinessTelephoneNumber") = DBNull.Value
          row("MobileTelephoneNumber") = DBNull.Value
          row("SMTPAddress") = DBNull.Value
        Else
          row.Delete()
        End If


      Next
      ' Accepting the changes removes the deleted rows from the table at once and keeps the
      ' cleared rows as unchanged.
      _dtOutlook.AcceptChanges()
      g.Refresh()


    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.SystemModal Or MsgBoxStyle.Critical, My.Application.Info.AssemblyName)
    End Try


  End Sub

  ''' <summary>
  ''' Reloads the data and the Outlook grid only when DataLakeRun2 reports success.
  ''' </summary>
  Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
    Try
      If DataLakeRun2() Then
        DataLoad()
        DataLoadOutlook()
      End If

    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.SystemModal Or MsgBoxStyle.Critical, My.Application.Info.AssemblyName)
    End Try
  End Sub

  ''' <summary>
  ''' Opens a new Outlook mail for the user to review, with the given subject and body. Addresses
  ''' come from _dtOutlook rows with a non-empty address and a positive Org_Rdo_Count: status 1 rows
  ''' become To recipients and status 2 rows become CC recipients.
  ''' </summary>
  Sub OutlookRun(strSubject As String, strBody As String)

    Dim dr1() As DataRow
    Dim dr2() As DataRow


    dr1 = _dtOutlook.Select("Status = 1 AND SMTPAddress <> '' AND Org_Rdo_Count > 0")
    dr2 = _dtOutlook.Select("Status = 2 AND SMTPAddress <> '' AND Org_Rdo_Count > 0")
    ' Without any To recipient no mail is created, even when CC rows exist.
    If (dr1.Length = 0) Then
      Return
    End If
    Try
      Dim lp() As Process
      Dim strime As String = "outlook"
      ' Outlook is started when no process of that name is running. DoEvents gives the launch a
      ' moment before the COM object is requested.
      lp = System.Diagnostics.Process.GetProcessesByName(strime)
      If lp.Count <= 0 Then
        System.Diagnostics.Process.Start(strime)
        System.Windows.Forms.Application.DoEvents()
      End If

      Dim oApp As Object
      Dim oMsg As Object
      Dim strMail As String
      Dim hs As New HashSet(Of String)

      oApp = CreateObject("Outlook.Application")
      ' In Outlook's object model, item type 0 is a mail item. All calls on oApp and oMsg are
      ' late-bound.
      oMsg = oApp.CreateItem(0)

      strMail = Nothing

      For Each dr As DataRow In dr1
        strMail = NZ(dr("SMTPAddress"), "")
        ' One lower-cased set is shared by both loops. An address that appears under both statuses
        ' is added once, as To, and repeats differing only in case are skipped.
        If hs.Contains(strMail.ToLower) = True Then Continue For
        hs.Add(strMail.ToLower)
        oMsg.Recipients.Add(strMail).type = 1
      Next
      For Each dr As DataRow In dr2
        strMail = NZ(dr("SMTPAddress"), "")
        If hs.Contains(strMail.ToLower) = True Then Continue For
        hs.Add(strMail.ToLower)
        oMsg.Recipients.Add(strMail).type = 2
      Next

      oMsg.Subject = strSubject
      ' A body that contains "<html>" in any case is set as HTML; any other body is set as plain
      ' text.
      If strBody.IndexOf("<html>", StringComparison.CurrentCultureIgnoreCase) > -1 Then
        oMsg.HTMLBody = strBody
      Else
        oMsg.Body = strBody
      End If
      ' The mail is shown, not sent, so the user makes the final decision.
      oMsg.Display

      oMsg = Nothing

    Catch ex As Exception
      Throw
    End Try
  End Sub

  ''' <summary>
  ''' Sets the row selector colour from the error code that clsGlobal.ErrDtOutlookDr leaves on a
  ''' row. The list index is passed as well, so that check can tell the three fixed rows apart.
  ''' </summary>
  Private Sub UltraGrid2_InitializeRow(sender As Object, e As Infragistics.Win.UltraWinGrid.InitializeRowEventArgs) Handles UltraGrid2.InitializeRow
    Try
      If e.Row.IsDataRow Then
        Dim dr As DataRow
        Dim i As Integer

        dr = CType(CType(e.Row.ListObject, DataRowView).Row, DataRow)
        i = e.Row.ListIndex
        clsGlobal.ErrDtOutlookDr(dr, i)
      End If
      If e.Row.DataErrorInfoResolved.HasErrors Then
        Dim iErr As Integer
        ' The column error text of Org_Value is read as a number through Val, so an empty text
        ' gives 0 and a reset colour.
        iErr = CInt(Val(e.Row.DataErrorInfoResolved.GetColumnError("Org_Value").ToString))

        ' Codes 1 and 3 colour the selector tomato and code 2 colours it yellow-green. Any other
        ' code resets the colour.
        If iErr = 1 Or iErr = 3 Then
          e.Row.RowSelectorAppearance.BackColor = Color.Tomato
        ElseIf iErr = 2 Then
          e.Row.RowSelectorAppearance.BackColor = Color.YellowGreen
        Else
          e.Row.RowSelectorAppearance.ResetBackColor()
        End If
      Else
        e.Row.RowSelectorAppearance.ResetBackColor()
      End If


    Catch ex As Exception

    End Try
  End Sub

  ''' <summary>
  ''' Copies contact row 0 into row 1. Pending grid edits are committed to _dtOutlook first so the
  ''' copy uses what the user typed.
  ''' </summary>
  Private Sub btn_Copy1_Click(sender As Object, e As EventArgs) Handles btn_Copy1.Click
    Try
      With UltraGrid2
        .PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.ExitEditMode)
        .UpdateData()
      End With
      _dtOutlook.AcceptChanges()

      If _dtOutlook.Rows.Count < 2 Then Exit Sub
      ' The value is copied through GetValueWithoutEmail, while the address and the other contact
      ' columns are copied as they are.
      _dtOutlook.Rows(1)("Value") = clsGlobal.GetValueWithoutEmail(_dtOutlook.Rows(0)("Value"))
      _dtOutlook.Rows(1)("Department") = _dtOutlook.Rows(0)("Department")
      _dtOutlook.Rows(1)("Firstname") = _dtOutlook.Rows(0)("Firstname")
      _dtOutlook.Rows(1)("Lastname") = _dtOutlook.Rows(0)("Lastname")
      _dtOutlook.Rows(1)("BusinessTelephoneNumber") = _dtOutlook.Rows(0)("BusinessTelephoneNumber")
      _dtOutlook.Rows(1)("MobileTelephoneNumber") = _dtOutlook.Rows(0)("MobileTelephoneNumber")
      _dtOutlook.Rows(1)("SMTPAddress") = _dtOutlook.Rows(0)("SMTPAddress")
      _dtOutlook.AcceptChanges()

      ' Only the target row's display is refreshed.
      UltraGrid2.DisplayLayout.Rows(1).Refresh(Infragistics.Win.UltraWinGrid.RefreshRow.RefreshDisplay)


    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.SystemModal Or MsgBoxStyle.Critical, My.Application.Info.AssemblyName)
    End Try
  End Sub

  ''' <summary>
  ''' Same as the first copy button, but copies row 0 into row 2, so at least three rows must exist.
  ''' </summary>
  Private Sub btn_Copy2_Click(sender As Object, e As EventArgs) Handles btn_Copy2.Click
    Try
      With UltraGrid2
        .PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.ExitEditMode)
        .UpdateData()
      End With
      _dtOutlook.AcceptChanges()

      If _dtOutlook.Rows.Count < 3 Then Exit Sub
      _dtOutlook.Rows(2)("Value") = clsGlobal.GetValueWithoutEmail(_dtOutlook.Rows(0)("Value"))
      _dtOutlook.Rows(2)("Department") = _dtOutlook.Rows(0)("Department")
      _dtOutlook.Rows(2)("Firstname") = _dtOutlook.Rows(0)("Firstname")
      _dtOutlook.Rows(2)("Lastname") = _dtOutlook.Rows(0)("Lastname")
      _dtOutlook.Rows(2)("BusinessTelephoneNumber") = _dtOutlook.Rows(0)("BusinessTelephoneNumber")
      _dtOutlook.Rows(2)("MobileTelephoneNumber") = _dtOutlook.Rows(0)("MobileTelephoneNumber")
      _dtOutlook.Rows(2)("SMTPAddress") = _dtOutlook.Rows(0)("SMTPAddress")
      _dtOutlook.AcceptChanges()

      UltraGrid2.DisplayLayout.Rows(2).Refresh(Infragistics.Win.UltraWinGrid.RefreshRow.RefreshDisplay)

    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.SystemModal Or MsgBoxStyle.Critical, My.Application.Info.AssemblyName)
    End Try

  End Sub

  ''' <summary>
  ''' Copies row 1 into row 2, again after committing pending grid edits to the table.
  ''' </summary>
  Private Sub btn_Copy3_Click(sender As Object, e As EventArgs) Handles btn_Copy3.Click
    Try
      With UltraGrid2
        .PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.ExitEditMode)
        .UpdateData()
      End With
      _dtOutlook.AcceptChanges()

      If _dtOutlook.Rows.Count < 3 Then Exit Sub
      ' Row 1 is the source here, so a row 1 filled by the first copy button can be passed on to
      ' row 2.
      _dtOutlook.Rows(2)("Value") = clsGlobal.GetValueWithoutEmail(_dtOutlook.Rows(1)("Value"))
      _dtOutlook.Rows(2)("Department") = _dtOutlook.Rows(1)("Department")
      _dtOutlook.Rows(2)("Firstname") = _dtOutlook.Rows(1)("Firstname")
      _dtOutlook.Rows(2)("Lastname") = _dtOutlook.Rows(1)("Lastname")
      _dtOutlook.Rows(2)("BusinessTelephoneNumber") = _dtOutlook.Rows(1)("BusinessTelephoneNumber")
      _dtOutlook.Rows(2)("MobileTelephoneNumber") = _dtOutlook.Rows(1)("MobileTelephoneNumber")
      _dtOutlook.Rows(2)("SMTPAddress") = _dtOutlook.Rows(1)("SMTPAddress")
      _dtOutlook.AcceptChanges()

      UltraGrid2.DisplayLayout.Rows(2).Refresh(Infragistics.Win.UltraWinGrid.RefreshRow.RefreshDisplay)

    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.SystemModal Or MsgBoxStyle.Critical, My.Application.Info.AssemblyName)
    End Try

  End Sub
End Class
