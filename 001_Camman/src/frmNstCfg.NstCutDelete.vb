' Handles the nesting-configuration grid: it loads and saves its layout, sets value limits per
' band, and saves after each row edit. When a top-band row is edited, NstCutSet stores that row's
' offset and part distance in NESTCUT, keyed by machine, material and thickness, before DataSave
' runs. NstCutGet reads those values back for a given key. NstCfgOrdDel marks every order and
' sheet row deleted and then calls DataUpdate; NstCfgDel opens a fresh connection for
' clsNst.NstCfgOrdDel. Each database routine creates and disposes its own connection, and each
' routine reports errors in a message box rather than raising them.
Imports System.Data.Common
Imports MelneNor
Imports BrariTro
Imports Infragistics.Win.UltraWinGrid

Partial Public Class frmNstCfg
    Inherits System.Windows.Forms.Form

#Region "Preferences"
    Private Function ResetLayoutUg2(showDlg As Boolean) As Boolean
        ' The same three band and relation names are passed to both load and save. Keep this list
        ' identical to the one in SaveLayoutUg so a restored layout treats the same bands the same
        ' way.
        Dim catExclude As New List(Of String) From {
            "NestCfg",
            "FK_NestCfgOrd_NestCfg",
            "FK_NestCfgSheet_NestCfg"
        }
        Return UGrid.DefaultLayoutLoad(_UgFilenameT, clsGlobal.StU, clsGlobal.LayoutSave, clsGlobal.StL, UltraGrid1, _UgKeyT, catExclude, showDlg)
    End Function

    Private Sub SaveLayoutUg()
        Try
            ' Any failure in saving the layout is shown to the user and then swallowed, so closing
            ' or saving the form is not interrupted.
            Dim catExclude As New List(Of String) From {
                "NestCfg",
                "FK_NestCfgOrd_NestCfg",
                "FK_NestCfgSheet_NestCfg"
            }
            UGrid.DefaultLayoutSave(_UgFilenameT, clsGlobal.StU, clsGlobal.LayoutSave, clsGlobal.StL, UltraGrid1, _UgKeyT, catExclude)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region

#Region "UltraGrid"
    Private Sub UltraGrid1_CellDataError(sender As Object, e As CellDataErrorEventArgs) Handles UltraGrid1.CellDataError
        ' Invalid input, such as a value below a column's MinValue, is silently reverted to the
        ' cell's previous value instead of raising the grid's error dialog.
        e.RaiseErrorEvent = False
        e.RestoreOriginalValue = True
    End Sub

    Private Sub UltraGrid1_InitializeRow(sender As Object, e As InitializeRowEventArgs) Handles UltraGrid1.InitializeRow
        Try
            ' The limits are set on the Column, so they apply to every row of that band, not only
            ' to this row.
            If e.Row.Band.Index = 0 Then            ' NestCfg
                e.Row.Cells("CfgOffset").Column.MinValue = 0
                e.Row.Cells("CfgPartdistance").Column.MinValue = 0
            ElseIf e.Row.Band.Index = 1 Then        ' NestCfgOrd
                e.Row.Cells("CfgOrdPrtPrgCount").Column.MinValue = 1
                ' The upper bound comes from the row currently being initialized. With
                ' CfgOrdPrtCount = 5, CfgOrdPrtPrgCount accepts 1 to 5 until another band-1 row is
                ' initialized and replaces the bound.
                e.Row.Cells("CfgOrdPrtPrgCount").Column.MaxValue = e.Row.Cells("CfgOrdPrtCount").Value
            ElseIf e.Row.Band.Index = 2 Then        ' NestCfgSheet
                e.Row.Cells("CfgSheetCount").Column.MinValue = 1
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub UltraGrid1_AfterRowUpdate(sender As Object, e As RowEventArgs) Handles UltraGrid1.AfterRowUpdate
        Try
            ' NstCutSet runs before DataSave, so the cut defaults are stored even if the later
            ' save fails.
            If e.Row.Band.Index = 0 Then        ' NestCfg
                NstCutSet()
            End If

            DataSave()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub NstCutSet()
        Dim dbCnn As DbConnection = Nothing
        Try
            ' Reads the grid's active row, not the updated row passed to the event.
            Dim drv As UltraGridRow = CType(UltraGrid1, UltraGridBase).ActiveRow
            If drv Is Nothing Then Exit Sub

            Dim strMachine As String = clsGlobal.NZ(drv.Cells("CfgMachine").Value, "")
            Dim strMaterial As String = clsGlobal.NZ(drv.Cells("CfgMaterial").Value, "")
            Dim dblMaterialThickness As Double = clsGlobal.NZ(drv.Cells("CfgMaterialThickness").Value, 0)
            Dim dblOffset As Double = clsGlobal.NZ(drv.Cells("CfgOffset").Value, 0)
            Dim dblPartdistance As Double = clsGlobal.NZ(drv.Cells("CfgPartdistance").Value, 0)

            ' Every key field and both values must be present and positive. For example, an offset
            ' of 0 or a blank material means nothing is written.
            If strMachine.Length = 0 Or strMaterial.Length = 0 Or dblMaterialThickness <= 0 Or dblOffset <= 0 Or dblPartdistance <= 0 Then Exit Sub

            dbCnn = _dbDc.Pf.CreateConnection
            dbCnn.ConnectionString = _dbDc.CnnStr
            If dbCnn.State = ConnectionState.Closed Then dbCnn.Open()

            Dim dbCmd As DbCommand = _dbDc.Pf.CreateCommand
            Dim strSql As String
            strSql = "SELECT COUNT(*) " &
                        "FROM NESTCUT " &
                        "WHERE CutMachine = @CutMachine AND " &
                              "CutMaterial = @CutMaterial AND " &
                              "CutMaterialThickness = @CutMaterialThickness"

            dbCmd = _dbDc.Pf.CreateCommand
            dbCmd.CommandText = strSql
            dbCmd.Connection = dbCnn

            ' The string lengths 100 and 50 bound the parameters for the machine and material. The
            ' same key is checked here and used again for the insert below.
            dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@CutMachine", DbType.String, 100, strMachine))
            dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@CutMaterial", DbType.String, 50, strMaterial))
            dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@CutMaterialThickness", DbType.Double, dblMaterialThickness))

            clsDbPf.CommandFix(dbCmd)

            Dim intCount As Integer = clsGlobal.NZ(dbCmd.ExecuteScalar, 0)

            ' A row is only inserted when none exists for the key. An existing NESTCUT row is
            ' never updated, so later edits to the offset or part distance for the same key are
            ' not stored.
            If intCount = 0 Then        ' exist not
                strSql = "INSERT INTO NESTCUT (CutMachine, CutMaterial, CutMaterialThickness, CutOffset, CutPartdistance) " &
                            "VALUES(@CutMachine, @CutMaterial, @CutMaterialThickness, @CutOffset, @CutPartdistance)"

                dbCmd = _dbDc.Pf.CreateCommand
                dbCmd.CommandText = strSql
                dbCmd.Connection = dbCnn

                dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@CutMachine", DbType.String, 100, strMachine))
                dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@CutMaterial", DbType.String, 50, strMaterial))
                dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@CutMaterialThickness", DbType.Double, dblMaterialThickness))
                dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@CutOffset", DbType.Double, dblOffset))
                dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@CutPartdistance", DbType.Double, dblPartdistance))

                clsDbPf.CommandFix(dbCmd)

                dbCmd.ExecuteNonQuery()
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
            ' Disposing closes the connection whether the routine returned early, finished or
            ' failed.
            If dbCnn IsNot Nothing Then dbCnn.Dispose()
        End Try
    End Sub

    Public Sub NstCutGet(strMachine As String, strMaterial As String, dblMaterialThickness As Double, ByRef dblOffset As Double, ByRef dblPartdistance As Double)
        Dim dbCnn As DbConnection = Nothing
        Try
            ' The outputs are zeroed first, so an empty key, a missing NESTCUT row or an error all
            ' return 0 for both values.
            dblOffset = 0
            dblPartdistance = 0

            If strMachine.Length = 0 Or strMaterial.Length = 0 Or dblMaterialThickness <= 0 Then Exit Sub

            dbCnn = _dbDc.Pf.CreateConnection
            dbCnn.ConnectionString = _dbDc.CnnStr
            If dbCnn.State = ConnectionState.Closed Then dbCnn.Open()

            Dim dbCmd As DbCommand = _dbDc.Pf.CreateCommand
            Dim strSql As String
            strSql = "SELECT CutOffset, CutPartdistance " &
                        "FROM NESTCUT " &
                        "WHERE CutMachine = @CutMachine AND " &
                              "CutMaterial = @CutMaterial AND " &
                              "CutMaterialThickness = @CutMaterialThickness"

            dbCmd = _dbDc.Pf.CreateCommand
            dbCmd.CommandText = strSql
            dbCmd.Connection = dbCnn

            dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@CutMachine", DbType.String, 100, strMachine))
            dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@CutMaterial", DbType.String, 50, strMaterial))
            dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@CutMaterialThickness", DbType.Double, dblMaterialThickness))

            clsDbPf.CommandFix(dbCmd)

            Dim dt As DataTable
            dt = New DataTable("NestCut")
            dt.Load(dbCmd.ExecuteReader())

            ' Only the first matching row is used. Any further rows with the same key are ignored.
            For Each drv As DataRow In dt.Rows
                dblOffset = clsGlobal.NZ(drv.Item("CutOffset"), 0)
                dblPartdistance = clsGlobal.NZ(drv.Item("CutPartdistance"), 0)

                Exit For
            Next
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
            If dbCnn IsNot Nothing Then dbCnn.Dispose()
        End Try
    End Sub

    Private Sub NstCfgDel()
        Dim dbCnn As DbConnection = Nothing
        Try
            ' The connection is created with its connection string but not opened here; it is
            ' passed to clsNst.NstCfgOrdDel together with the workstation and user ids, and it is
            ' disposed afterwards.
            dbCnn = _dbDc.Pf.CreateConnection
            dbCnn.ConnectionString = _dbDc.CnnStr

            clsNst.NstCfgOrdDel(dbCnn, _WsId, _UserId)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
            If dbCnn IsNot Nothing Then dbCnn.Dispose()
        End Try
    End Sub

    Public Sub NstCfgOrdDel()
        Try
            With _objDs
                ' Both child tables are marked deleted in the dataset first, so a single
                ' DataUpdate call can send all the deletions.
                TableRowsDelete(.Tables("NestCfgOrd"))
                TableRowsDelete(.Tables("NestCfgSheet"))

                DataUpdate()
            End With
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub TableRowsDelete(ByRef dt As DataTable)
        ' The loop runs backwards because deleting a newly added row removes it from Rows, which
        ' shifts the indices of later rows. The RowState check skips rows that are already marked
        ' deleted.
        For r As Integer = dt.Rows.Count - 1 To 0 Step -1
            Dim drv As DataRow = dt.Rows(r)
            If drv.RowState <> DataRowState.Deleted Then drv.Delete()
        Next
    End Sub

#End Region
End Class
