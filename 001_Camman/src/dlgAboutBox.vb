' Fills an about dialog from the assembly's metadata when it loads, closes it on OK, and offers a
' button that shows information about bundled additional software. The license button first looks
' for a PDF next to the executable and opens it if one is there. Otherwise it takes a table from
' clsLicense.GetLicenes, leaves out rows from the application's own company, and binds the rest to
' a read-only grid built at runtime inside a dlgInfo dialog. Both handlers catch every exception
' and show its full text in a critical message box instead of letting it propagate.
#Region "Option(s)"

Option Explicit On              ' erzwingt explizites deklarieren von variablen
Option Strict On                ' no implizite Konvertierungen von Typen

#End Region             ' Option(s)

#Region "Imports"

Imports Infragistics.Win.UltraWinGrid
Imports MelneNor.UGrid

#End Region             ' Imports

#Region "Namespace"

#End Region             ' Namespace

#Region "dlgAboutBox"

Public NotInheritable Partial Class dlgAboutBox

#Region "Ereignisbehandlungsroutinen"

    ''' <summary>
    ''' If any step fails, the rest of the setup is skipped, and controls filled before the failure
    ''' keep their new values.
    ''' </summary>
    Private Sub dlgAboutBox_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            Dim Title As String

            ' Titel des Formulars setzen
            If My.Application.Info.Title <> "" Then
                Title = My.Application.Info.Title
            Else
                ' When the title attribute is empty, the assembly name is used instead, with any
                ' extension removed.
                Title = System.IO.Path.GetFileNameWithoutExtension(My.Application.Info.AssemblyName)
            End If
            Text = $"Info {Title}"

            ' Alle Textfelder initialisieren
            LabelProductName.Text = My.Application.Info.ProductName
            LabelVersion.Text = $"Version {My.Application.Info.Version.ToString}"
            LabelCopyright.Text = My.Application.Info.Copyright
            LabelCompanyName.Text = My.Application.Info.CompanyName

            ' The file's last write time appears in the description box. It is the modification
            ' time on disk, not a value stored in the assembly.
            Dim fi As New System.IO.FileInfo(Reflection.Assembly.GetExecutingAssembly().Location)
            ' Both bitness texts start at 32bit and switch only when the matching check returns
            ' True.
            Dim Text1 As String = "Application is 32bit"
            If MelneNor.Common.Is64BitApp() Then
                Text1 = "Application is 64bit"
            End If
            Dim Text2 As String = "Operationsystem is 32bit"
            If MelneNor.Common.Is64BitOS() Then
                Text2 = "Operationsystem is 64bit"
            End If


            ' Description, timestamp and the bitness block are separated by blank lines (double
            ' CRLF), while the two bitness lines sit on consecutive lines.
            TextBoxDescription.Text = My.Application.Info.Description & vbCrLf & vbCrLf & fi.LastWriteTime.ToString & vbCrLf & vbCrLf & Text1 & vbCrLf & Text2

            ' LogoPictureBox aus Symbol der EXE-Datei ermitteln
            Dim Symbole As Icon = Icon.ExtractAssociatedIcon(Application.ExecutablePath)
            ' The associated icon is converted to a bitmap because PictureBox.Image takes an
            ' Image, not an Icon.
            Dim Bild As Bitmap = Symbole.ToBitmap()
            LogoPictureBox.Image = Bild

            OKButton.Image = clsGlobal.Rm.GetImage("Button_Accept", clsGlobal.Size16)
            btn_Licenes.Text = clsGlobal.Rm.GetString("btn_Licenes", "Additional Software")
            ' AutoSize lets the button grow to fit whatever caption the resource lookup returns.
            btn_Licenes.AutoSize = True
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub OKButton_Click(sender As Object, e As EventArgs) Handles OKButton.Click
        Me.Close()
    End Sub
    Private Sub btn_Licenes_Click(sender As Object, e As EventArgs) Handles btn_Licenes.Click
        Try
            ' A file named AdditionalSoftware.pdf in the application directory takes precedence.
            ' When it exists, it is handed to the shell and the grid dialog is never built.
            Dim pdffile As String = IO.Path.Combine(My.Application.Info.DirectoryPath, "AdditionalSoftware.pdf")
            If IO.File.Exists(path:=pdffile) Then
                clsGlobal.Pro.ShellExecute(pdffile)
                Exit Sub
            End If

            Dim DatTab As DataTable = clsLicense.GetLicenes
            ' The DataView filter hides rows whose CompanyName equals this application's own
            ' company, so only components from other companies are listed. The rows are then
            ' sorted by Id.
            DatTab.DefaultView.RowFilter = $"CompanyName <> '{My.Application.Info.CompanyName}'"
            DatTab.DefaultView.Sort = "Id"

            ' Captions change only the header text. The column keys keep their original names,
            ' which the visibility list below relies on.
            DatTab.Columns("Id").Caption = "Name"
            DatTab.Columns("FileVersion").Caption = "Version"

            DatTab.Columns("CompanyName").Caption = "Company"
            DatTab.Columns("LegalCopyright").Caption = "Copyright"
            DatTab.Columns("ProductName").Caption = "Product"
            DatTab.Columns("Comments").Caption = "Comments"

            ' dlgInfo serves as a generic container here. Its OK button is hidden, so the user
            ' closes it without that button.
            Dim Info As New dlgInfo
            Info.Name = "dlgLicenes"
            Info.Text = clsGlobal.Rm.GetString("btn_Licenes", "Additional Software")
            Info.Icon = clsGlobal.Rm.GetIcon("ToolLicense")
            Info.OK_Button.Visible = False

            ' The grid is created in code and docked to fill Panel1 of the dialog.
            Dim grdDaten As New Infragistics.Win.UltraWinGrid.UltraGrid
            Info.Panel1.Controls.Add(value:=grdDaten)
            With grdDaten
                .Dock = System.Windows.Forms.DockStyle.Fill
                .Text = ""

                .DisplayLayout.ViewStyle = Infragistics.Win.UltraWinGrid.ViewStyle.SingleBand
                .DisplayLayout.ViewStyleBand = Infragistics.Win.UltraWinGrid.ViewStyleBand.Vertical

                ' Adding, deleting and updating are disabled, so the grid is read-only. Selection,
                ' column sizing, multi-column sorting by header click and the filter row still
                ' work.
                .DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.No
                .DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.False
                .DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.False

                .DisplayLayout.Override.AllowMultiCellOperations = Infragistics.Win.UltraWinGrid.AllowMultiCellOperation.All

                .DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.True
                .DisplayLayout.Override.RowSelectorHeaderStyle = Infragistics.Win.UltraWinGrid.RowSelectorHeaderStyle.SeparateElement
                .DisplayLayout.Override.SelectTypeCol = Infragistics.Win.UltraWinGrid.SelectType.Extended
                .DisplayLayout.Override.AllowColMoving = Infragistics.Win.UltraWinGrid.AllowColMoving.WithinBand
                .DisplayLayout.Override.AllowColSizing = Infragistics.Win.UltraWinGrid.AllowColSizing.Free
                .DisplayLayout.Override.AllowColSwapping = Infragistics.Win.UltraWinGrid.AllowColSwapping.NotAllowed

                .DisplayLayout.Override.AllowRowLayoutCellSpanSizing = Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing.Both
                .DisplayLayout.Override.AllowRowLayoutColMoving = Infragistics.Win.Layout.GridBagLayoutAllowMoving.AllowRowMoving
                .DisplayLayout.Override.AllowRowLayoutLabelSpanSizing = Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing.Both

                .DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortMulti
                .DisplayLayout.Override.HeaderStyle = Infragistics.Win.HeaderStyle.Standard

                .DisplayLayout.Override.FilterUIType = Infragistics.Win.UltraWinGrid.FilterUIType.FilterRow
                .DisplayLayout.Override.FilterOperandStyle = Infragistics.Win.UltraWinGrid.FilterOperandStyle.Highlight
                .DisplayLayout.Override.FilterOperatorDefaultValue = Infragistics.Win.UltraWinGrid.FilterOperatorDefaultValue.Equals
                .DisplayLayout.Override.FilterOperatorDropDownItems = Infragistics.Win.UltraWinGrid.FilterOperatorDropDownItems.All
                ' Filters are applied when Enter is pressed or the row is left, not on every
                ' keystroke.
                .DisplayLayout.Override.FilterEvaluationTrigger = Infragistics.Win.UltraWinGrid.FilterEvaluationTrigger.OnEnterKeyOrLeaveRow

                .DisplayLayout.Override.CellMultiLine = Infragistics.Win.DefaultableBoolean.True

                ' Binding to DefaultView rather than to the table keeps the row filter and sort
                ' set above.
                .DataSource = DatTab.DefaultView

                DefaultRowAppearance(grdDaten, clsGlobal.StA)
                UseFixedHeaders(grdDaten)

                ' The order of this list decides both which columns are visible and their
                ' left-to-right order.
                Dim l As New List(Of String) From {
                    "Id",
                    "FileVersion",
                    "CompanyName",
                    "LegalCopyright",
                    "ProductName",
                    "Comments"
                }

                ' Spaltennamen deklarieren
                If .DisplayLayout.Bands.Count > 0 Then

                    ' alle Spalten vor dem Setzen der Sichtbarkeit in folgenden Parametern initialisieren und danach formatieren
                    For Each Column As UltraGridColumn In .DisplayLayout.Bands(0).Columns
                        ' Keys are matched without regard to case, so every column not named in
                        ' the list is hidden.
                        If l.Contains(Column.Key, StringComparer.CurrentCultureIgnoreCase) Then
                            Column.Hidden = False
                        Else
                            Column.Hidden = True
                        End If
                    Next

                    ' Positions are handed out one after another, only to names found in the band.
                    ' For example, if FileVersion were missing, Id would get 0 and CompanyName 1,
                    ' leaving no gap.
                    Dim i As Integer = -1
                    For Each sel As String In l
                        If Not .DisplayLayout.Bands(0).Columns.IndexOf(sel) > -1 Then Continue For
                        i += 1
                        .DisplayLayout.Bands(0).Columns(sel).Header.VisiblePosition = i
                    Next

                End If
            End With

            ' ShowDialog blocks until the dialog closes. A form shown modally is not disposed when
            ' it closes, so Dispose is called explicitly afterwards.
            Info.ShowDialog(owner:=Me)
            Info.Dispose()

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

#End Region         ' Ereignisbehandlungsroutinen

End Class

#End Region         ' dlgAboutBox

#Region "Namespace"

#End Region             ' Namespace
