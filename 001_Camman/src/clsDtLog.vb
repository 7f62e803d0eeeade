''' <summary>
''' Serializable with the protected constructor and GetObjectData lets the log round-trip through a
''' formatter, and columns and rows are then restored from the stream.
''' </summary>
<System.Serializable()> _
Public Class clsDtLog
  Inherits DataTable

#Region "Serialization"
  ''' <summary>
  ''' used for serialization
  ''' </summary>
  Protected Sub New( _
   ByVal info As System.Runtime.Serialization.SerializationInfo, _
   ByVal context As System.Runtime.Serialization.StreamingContext)
    MyBase.New(info, context)
  End Sub
  ''' <summary>
  ''' used for serialization 
  ''' </summary>
  <Security.Permissions.SecurityPermission(Security.Permissions.SecurityAction.Demand, SerializationFormatter:=True)> _
  Overrides Sub GetObjectData( _
   ByVal info As System.Runtime.Serialization.SerializationInfo, _
   ByVal context As System.Runtime.Serialization.StreamingContext)
    MyBase.GetObjectData(info, context)
  End Sub
#End Region

  ''' <summary>
  ''' create instance of datatable
  ''' </summary>
  Sub New()
    ' Localize builds resource keys from this name, such as "Table_Log_Column_key_Caption".
    Me.TableName = "Log"
    Me.Columns.Add("key", GetType(System.String))
    Me.Columns.Add("txt", GetType(System.String))
  End Sub
  ''' <summary>
  ''' add row
  ''' </summary>
  Overloads Sub Add(ByVal key As String, ByVal txt As String)
    ' A key or text that is Nothing or empty adds no row, so HasRows only counts entries with both
    ' parts.
    If key Is Nothing Or txt Is Nothing Then
      Exit Sub
    End If
    If key.Length = 0 Or txt.Length = 0 Then
      Exit Sub
    End If
    Me.Rows.Add(New String() {key, txt})
  End Sub
  ''' <summary>
  ''' return true, if datatbale has at least one row, else false
  ''' </summary>
  Function HasRows() As Boolean
    If Me.Rows.Count = 0 Then
      Return False
    Else
      Return True
    End If
  End Function
  ''' <summary>
  ''' show log dialog owned by the main form; return the dialog result
  ''' </summary>
  Overloads Function ShowDialog() As System.Windows.Forms.DialogResult
    Dim dlg As New dlgLog(Me)
    Dim Res As Windows.Forms.DialogResult
    ' The main form is the owner, and the dialog is disposed after its result is read because a
    ' modal form is not disposed on close.
    Res = dlg.ShowDialog(Camman.clsGlobal.GetMainForm)
    dlg.Dispose()
    Return Res
  End Function
  ''' <summary>
  ''' show log dialog in the taskbar and topmost; return the dialog result
  ''' </summary>
  Overloads Function ShowDialogTask() As System.Windows.Forms.DialogResult
    Dim dlg As New dlgLog(Me)
    ' No owner is passed here, so the taskbar entry and TopMost keep the dialog easy to find.
    dlg.ShowInTaskbar = True
    dlg.TopMost = True
    Dim Res As Windows.Forms.DialogResult
    Res = dlg.ShowDialog()
    dlg.Dispose()
    Return Res
  End Function
  ''' <summary>
  ''' localize columns
  ''' </summary>
  Sub Localize()
    Try
      For Each c As System.Data.DataColumn In Me.Columns
        ' The column name is passed as the default caption.
        c.Caption = Camman.clsGlobal.Rm.GetString(String.Format("Table_{0}_Column_{1}_Caption", Me.TableName, c.ColumnName), c.ColumnName)
      Next
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

End Class
