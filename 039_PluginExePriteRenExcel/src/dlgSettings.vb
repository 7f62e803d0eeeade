' A settings dialog that loads the all-user settings from clsGlobal.StA into the GalsaRen1 control
' and writes them back only when OK is pressed. Load builds _Settings, sets whether one property
' is visible, binds the object to the control, restores size and label width from clsGlobal.StU,
' and then adds runtime toolbar buttons. Each button opens a sub-dialog or a PDF settings call for
' a group of values held in _Settings. FormClosing stores the layout and releases _Settings, so
' the button handlers can only work while the form is open.
Imports System.Windows
Imports MelneNorSettings.MelneNorSettings
Imports MelneNor

Public Class dlgSettings
  Private _Plugin As String = Nothing
  ''' <summary>
  ''' Created in Load and read by every button handler and by OK. It is set to Nothing in
  ''' FormClosing.
  ''' </summary>
  Private _Settings As clsAllUserSettings

  Private Sub OK_Button_Click(sender As System.Object, e As System.EventArgs) Handles OK_Button.Click
    Try
      ' Saving comes before DialogResult and Close. If SaveSettings throws, the message box
      ' appears, DialogResult is not set to OK, and the dialog stays open.
      _Settings.SaveSettings()
      DialogResult = Windows.Forms.DialogResult.OK
      Me.Close()
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  Private Sub Cancel_Button_Click(sender As System.Object, e As System.EventArgs) Handles Cancel_Button.Click
    Try
      ' There is no SaveSettings call here, so grid edits are not written by this path.
      DialogResult = Windows.Forms.DialogResult.Cancel
      Me.Close()
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>
  ''' Runs on OK, on Cancel and when the window is closed. The label width is stored only when
  ''' clsGlobal.LayoutSave is set, and LayoutSaveSize receives the same flag.
  ''' </summary>
  Private Sub dlgSettings_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
    Try
      Dim userSettings As MelneNorSettings.MelneNorSettings = clsGlobal.StU
      If clsGlobal.LayoutSave Then
        ' The key is built from the form name, so a form named dlgSettings uses
        ' "dlgSettings.LabelWidth". Load reads the same key back.
        userSettings.Item(Me.Name & ".LabelWidth") = GalsaRen1.LabelWidth
      End If
      userSettings = Nothing

      LayoutSaveSize(Me, clsGlobal.StU, clsGlobal.LayoutSave)
      _Settings = Nothing
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  Private Sub dlgSettings_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
    Try

      ' Built fresh from the all-user store on each load, so the control starts from the stored
      ' values, not from any earlier dialog session.
      _Settings = New clsAllUserSettings(clsGlobal.StA)

      Me.Icon = clsGlobal.Rm.GetIcon("ToolSettings")

      Me.Text = clsGlobal.Rm.GetString(Me.Name & "_Text", "Einstellungen")
      OK_Button.Image = clsGlobal.Rm.GetImage("Button_Accept", clsGlobal.Size16)
      Cancel_Button.Image = clsGlobal.Rm.GetImage("Button_Cancel", clsGlobal.Size16)
      SetClassPropertyBrowsable("DataLakePdfExtractionFile", clsPdf._PdfExtractionMode)

      GalsaRen1.SelectedObject = _Settings

      GalsaRen1.SelectFirst()

      LayoutLoadSize(Me, clsGlobal.StU)
      CursorPosition(Me)

      Dim userSettings As MelneNorSettings.MelneNorSettings = clsGlobal.StU
      ' The width is applied only when a value was stored. The second argument is a fallback of
      ' 40% of the control width, for example 200 for a 500-pixel control.
      If Not userSettings.Item(Me.Name & ".LabelWidth") Is Nothing Then
        GalsaRen1.LabelWidth = CInt(userSettings.Item(Me.Name & ".LabelWidth", CInt(GalsaRen1.Width * 0.4)))
      End If
      userSettings = Nothing

      ' The click handlers are wired with Handles, so assigning new items to these fields attaches
      ' those handlers. Each image and tooltip falls back to the given default when no resource is
      ' found.
      btn_TplFile = New System.Windows.Forms.ToolStripMenuItem
      btn_TplFile.Image = clsGlobal.Rm.GetImage("Image_TplFile", clsGlobal.Size16)
      btn_TplFile.ToolTipText = clsGlobal.Rm.GetString("btn_TplFile_ToolTipText", "btn_TplFile")
      btn_TplFile.Overflow = ToolStripItemOverflow.AsNeeded

      btn_UidFile = New System.Windows.Forms.ToolStripMenuItem
      btn_UidFile.Image = clsGlobal.Rm.GetImage("Image_UidFile", clsGlobal.Size16)
      btn_UidFile.ToolTipText = clsGlobal.Rm.GetString("btn_UidFile_ToolTipText", "btn_UidFile")
      btn_UidFile.Overflow = ToolStripItemOverflow.AsNeeded

      btn_Cnn = New System.Windows.Forms.ToolStripMenuItem
      btn_Cnn.Image = clsGlobal.Rm.GetImage("Image_Cnn", clsGlobal.Size16)
      btn_Cnn.ToolTipText = clsGlobal.Rm.GetString("btn_Cnn_ToolTipText", "btn_Cnn")
      btn_Cnn.Overflow = ToolStripItemOverflow.AsNeeded

      btn_Rdo = New System.Windows.Forms.ToolStripMenuItem
      btn_Rdo.Image = clsGlobal.Rm.GetImage("Image_Rdo", clsGlobal.Size16)
      btn_Rdo.ToolTipText = clsGlobal.Rm.GetString("btn_Rdo_ToolTipText", "btn_Rdo")
      btn_Rdo.Overflow = ToolStripItemOverflow.AsNeeded

      btn_Edt = New System.Windows.Forms.ToolStripMenuItem
      btn_Edt.Image = clsGlobal.Rm.GetImage("Image_Edt", clsGlobal.Size16)
      btn_Edt.ToolTipText = clsGlobal.Rm.GetString("btn_Edt_ToolTipText", "btn_Edt")
      btn_Edt.Overflow = ToolStripItemOverflow.AsNeeded

      btn_Caq = New System.Windows.Forms.ToolStripMenuItem
      btn_Caq.Image = clsGlobal.Rm.GetImage("Image_Caq", clsGlobal.Size16)
      btn_Caq.ToolTipText = clsGlobal.Rm.GetString("btn_Caq_ToolTipText", "btn_Caq")
      btn_Caq.Overflow = ToolStripItemOverflow.AsNeeded

      btn_Das = New System.Windows.Forms.ToolStripMenuItem
      btn_Das.Image = clsGlobal.Rm.GetImage("Image_Das", clsGlobal.Size16)
      btn_Das.ToolTipText = clsGlobal.Rm.GetString("btn_Das_ToolTipText", "btn_Das")
      btn_Das.Overflow = ToolStripItemOverflow.AsNeeded

      btn_Ord = New System.Windows.Forms.ToolStripMenuItem
      btn_Ord.Image = clsGlobal.Rm.GetImage("Image_Ord", clsGlobal.Size16)
      btn_Ord.ToolTipText = clsGlobal.Rm.GetString("btn_Ord_ToolTipText", "btn_Ord")
      btn_Ord.Overflow = ToolStripItemOverflow.AsNeeded

      btn_Pdf = New System.Windows.Forms.ToolStripMenuItem
      btn_Pdf.Image = clsGlobal.Rm.GetImage("Image_Pdf", clsGlobal.Size16)
      btn_Pdf.ToolTipText = clsGlobal.Rm.GetString("btn_Pdf_ToolTipText", "btn_Pdf")
      btn_Pdf.Overflow = ToolStripItemOverflow.AsNeeded

      ' The extraction button is created only in extraction mode. Otherwise the field stays
      ' Nothing, and the label loop and the toolbar code below skip it.
      If clsPdf._PdfExtractionMode Then
        btn_PdfExtraction = New System.Windows.Forms.ToolStripMenuItem
        btn_PdfExtraction.Image = clsGlobal.Rm.GetImage("Image_PdfExtraction", clsGlobal.Size16)
        btn_PdfExtraction.ToolTipText = clsGlobal.Rm.GetString("btn_PdfExtraction_ToolTipText", "btn_PdfExtraction")
        btn_PdfExtraction.Overflow = ToolStripItemOverflow.AsNeeded
      End If

      btn_DataLakeColChooser = New System.Windows.Forms.ToolStripMenuItem
      btn_DataLakeColChooser.Image = clsGlobal.Rm.GetImage("Image_DataLakeColChooser", clsGlobal.Size16)
      btn_DataLakeColChooser.ToolTipText = clsGlobal.Rm.GetString("btn_DataLakeColChooser_ToolTipText", "btn_DataLakeColChooser")
      btn_DataLakeColChooser.Overflow = ToolStripItemOverflow.AsNeeded

      ' An image that no resource file holds is a blank placeholder: each button also shows its tooltip text.
      For Each btn As ToolStripMenuItem In {btn_TplFile, btn_UidFile, btn_Cnn, btn_Rdo, btn_Edt, btn_Caq, btn_Das, btn_Ord, btn_Pdf, btn_PdfExtraction, btn_DataLakeColChooser}
        If btn IsNot Nothing Then btn.Text = btn.ToolTipText
      Next

      ' The buttons go into each ToolStrip among the control's direct children. A ToolStripItem
      ' belongs to one strip at a time, so if there were several strips, the items would end up on
      ' the last one.
      For Each ctrl As Control In GalsaRen1.Controls
        If TypeOf ctrl Is ToolStrip Then
          With CType(ctrl, ToolStrip)
            .Items.Add(btn_TplFile)
            .Items.Add(btn_UidFile)
            .Items.Add(btn_Cnn)
            .Items.Add(btn_Rdo)
            .Items.Add(btn_Edt)
            .Items.Add(btn_Caq)
            .Items.Add(btn_Das)
            .Items.Add(btn_Ord)
            .Items.Add(btn_Pdf)
            ' Adding Nothing to the item collection would throw, so the optional button is checked
            ' first.
            If btn_PdfExtraction IsNot Nothing Then
              .Items.Add(btn_PdfExtraction)
            End If
            .Items.Add(btn_DataLakeColChooser)
          End With
        End If
      Next

    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>
  ''' Each dialog handler works the same way: it passes the relevant _Settings values into the
  ''' dialog and disposes the dialog through Using. Errors are shown system-modal, with the assembly
  ''' name as the title.
  ''' </summary>
  Private Sub btn_UidFile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn_UidFile.Click
    Try
      Using dlg As New dlgUid(_Settings.FileUid)
        dlg.ShowDialog(Me)
      End Using
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical + MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
    End Try
  End Sub

  Private Sub btn_TplFile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn_TplFile.Click
    Try
      Using dlg As New dlgTpl(_Settings.FileTpl, _Settings.DirTpl, True)
        dlg.ShowDialog(Me)
      End Using
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical + MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
    End Try
  End Sub

  Private Sub btn_Cnn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn_Cnn.Click
    Try
      ' dlgCnn serves three sources: emb5 with the Cnn values, caq with the Caq values, and ord
      ' with the Ord values. Only caq passes a sixth value, CaqFilter; the others pass Nothing.
      Using dlg As New dlgCnn(dlgCnn.enumDataSource.emb5, _Settings.CnnDataSource, _Settings.CnnInitialCatalog, _Settings.CnnUserId, _Settings.CnnPassword, Nothing)
        dlg.ShowDialog(Me)
      End Using
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical + MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
    End Try
  End Sub

  Private Sub btn_Rdo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn_Rdo.Click
    Try
      Using dlg As New dlgRdo(_Settings.OALType)
        dlg.ShowDialog(Me)
      End Using
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical + MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
    End Try
  End Sub

  Private Sub btn_Edt_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn_Edt.Click
    Try
      ' Receives the emb5 connection values and OALType along with FileEdt, so it uses the same
      ' connection that btn_Cnn edits.
      Using dlg As New dlgEdt(_Settings.FileEdt, _Settings.OALType, _Settings.CnnDataSource, _Settings.CnnInitialCatalog, _Settings.CnnUserId, _Settings.CnnPassword)
        dlg.ShowDialog(Me)
      End Using
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical + MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
    End Try
  End Sub

  Private Sub btn_Caq_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn_Caq.Click
    Try
      Using dlg As New dlgCnn(dlgCnn.enumDataSource.caq, _Settings.CaqDataSource, _Settings.CaqInitialCatalog, _Settings.CaqUserId, _Settings.CaqPassword, _Settings.CaqFilter)
        dlg.ShowDialog(Me)
      End Using
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical + MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
    End Try
  End Sub

  Private Sub btn_Das_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn_Das.Click
    Try
      Using dlg As New dlgGarage(_Settings.DasFileGarage)
        dlg.ShowDialog(Me)
      End Using
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical + MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
    End Try
  End Sub

  Private Sub btn_Ord_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn_Ord.Click
    Try
      Using dlg As New dlgCnn(dlgCnn.enumDataSource.ord, _Settings.OrdDataSource, _Settings.OrdInitialCatalog, _Settings.OrdUserId, _Settings.OrdPassword, Nothing)
        dlg.ShowDialog(Me)
      End Using
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical + MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
    End Try
  End Sub

  Private Sub btn_Pdf_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn_Pdf.Click
    Try
      ' Builds a four-column list of rows (name, caption, type, sample value) from three sources
      ' and hands it to ElraBex.PdfSettings. The existing rows are cleared so only the rows built
      ' here are passed.
      Dim dtSettings As DataTable = ElraBex.ElraBex.GetDataTableCam()
      dtSettings.Rows.Clear()

      Dim ds As New JalleLia.DsLayCols
      ds.DataLoadLocalize()

      Dim dtLay As DataTable = ds.Tables("LayCol")

#Region "Plugin"
      ' Seeds for the sample values. Each typed row advances its counter, so samples stay
      ' distinct: the first Int16 gets 1, the first Int32 gets 1001, the first Double gets 1.55,
      ' and the first DateTime gets one day after now.
      Dim i16 As Short = 0
      Dim i32 As Integer = 1000
      Dim dbl As Double = 0.55
      Dim dat As DateTime = Now
      Dim nam As String = String.Empty
      Dim cap As String = String.Empty
      Dim typ As String = String.Empty
      Dim def As String = String.Empty

      Dim iStyle As Integer = 0
      Dim dr As DataRow = Nothing

      For Each dr In dtLay.Rows
        nam = dr.Item("Key").ToString
        typ = dr.Item("Datatype").ToString
        cap = dr.Item("Caption").ToString
        ' The caption falls back from Caption to Name to Key, so a row with both empty is labelled
        ' by its key.
        If cap.Length = 0 Then
          cap = dr.Item("Name").ToString
          If cap.Length = 0 Then
            cap = nam
          End If
        End If
        ' Val returns 0 for empty or non-numeric text, so a missing StyleEdit is treated as a
        ' style other than 3.
        iStyle = CInt(Val(dr.Item("StyleEdit").ToString))

        ' Matching uses prefixes. A style-3 integer always gets 1 and does not advance its
        ' counter, so the next counted Int16 still follows the previous one.
        If typ.StartsWith("Int16") Then
          If iStyle = 3 Then
            def = CStr(1)
          Else
            i16 = CShort(i16 + 1)
            def = CStr(i16)
          End If
        ElseIf typ.StartsWith("Int32") Then
          If iStyle = 3 Then
            def = CStr(1)
          Else
            i32 = i32 + 1
            def = CStr(i32)
          End If
        ElseIf typ.StartsWith("Double") Then
          dbl = dbl + 1.0
          def = CStr(dbl)
        ElseIf typ.StartsWith("DateTime") Then
          dat = dat.AddDays(1)
          def = dat.ToString
        Else
          ' Types without a counter use the row name itself as the sample, for example "ncdata_"
          ' followed by the key.
          def = "ncdata_" & nam
        End If
        dtSettings.Rows.Add(New Object() {"ncdata_" & nam, cap, typ, def})
      Next

#End Region

#Region "Dialog"
      Dim lstDialog As List(Of String) = clsGlobal.GetLstDialog()
      For Each nam In lstDialog
        typ = "String"
        def = "dialog_" & nam
        ' FileNo entries continue the same i16 counter as the plugin rows. If those rows used 1 to
        ' 3, the first FileNo gets 4.
        If nam.EndsWith("FileNo") Then
          typ = "Int16"
          i16 = CShort(i16 + 1)
          def = CStr(i16)
        End If
        dtSettings.Rows.Add(New Object() {"dialog_" & nam, nam, typ, def})
      Next
#End Region

#Region "Uid"
      ' Adds one string row per column of the uid schema, with the column name as the caption.
      Dim dt As DataTable = clsGlobal.GetDataTableSchemaUid()
      For Each dc As DataColumn In dt.Columns
        nam = dc.ColumnName
        typ = "String"
        def = "uid_" & nam
        dtSettings.Rows.Add(New Object() {"uid_" & nam, nam, typ, def})
      Next
#End Region

      ' Marks the rows as unchanged before passing the table on.
      dtSettings.AcceptChanges()
      ' The template directory from the settings is passed with an empty second argument.
      ElraBex.ElraBex.PdfSettings(_Settings.DirTpl, String.Empty, dtSettings)

    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical + MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
    End Try
  End Sub

  Private Sub btn_PdfExtraction_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn_PdfExtraction.Click
    Try
      ' Only this call receives the extraction file path. The button exists only in extraction
      ' mode.
      ElraBex.LorvotroPdfExtraction.PdfSettings(_Settings.DataLakePdfExtractionFile)
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical + MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
    End Try
  End Sub

  Private Sub btn_DataLakeColChooser_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn_DataLakeColChooser.Click
    Try
      ' The column-chooser file path from the settings is passed to the dialog.
      Using dlg As New dlgDataLakeColChooser(_Settings.DataLakeColChooserFile)
        dlg.ShowDialog(Me)
      End Using
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical + MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
    End Try
  End Sub


  Private Sub SetClassPropertyBrowsable(propertyName As String, value As Boolean)
    Try
      ' Fetches the BrowsableAttribute instance from the property descriptor of _Settings. The
      ' next lines overwrite its private "browsable" field through reflection.
      Dim attr As System.ComponentModel.BrowsableAttribute = CType(System.ComponentModel.TypeDescriptor.GetProperties(_Settings).Item(propertyName).Attributes(GetType(System.ComponentModel.BrowsableAttribute)), System.ComponentModel.BrowsableAttribute)
      Dim field As System.Reflection.FieldInfo = attr.GetType.GetField("browsable", System.Reflection.BindingFlags.NonPublic Or System.Reflection.BindingFlags.Instance)
      ' If the property or the private field is not found, the exception is swallowed and the
      ' property keeps its visibility, with no message shown.
      field.SetValue(attr, value)
    Catch
    End Try
  End Sub

End Class
