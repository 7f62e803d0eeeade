' A modal dialog that lets the user pick a template file from a list stored in an XML file. Load
' builds the clsDsTemplatelist dataset, fills its "Template" table through DataLoad and binds it
' to UltraGrid1. Each activated row is shown in the PluginCtlImageView1 preview pane. OK or a
' double-click goes through GetTemplatelist, which returns the chosen path in _tplFilename only if
' that file exists. On closing, the form size, the grid layout and the dock layout are written to
' XML files in the user directory, and Load and the init methods read them back.
Imports MelneNor
Imports MelneNor.MyForm
Imports MelneNor.Common

Public Class dlgTemplatelist

#Region "Declarations"

    ''' <summary>
    ''' Path of the XML list file. The caller must set it before the dialog is shown, because Load
    ''' reads it and also puts it in the window title.
    ''' </summary>
    Public _xmlTemplatelist As String = Nothing
    ''' <summary>
    ''' Created in Load, filled by DataLoad, bound to UltraGrid1 and disposed in FormClosing, so
    ''' Load must run before DataLoad and UltraGridInit.
    ''' </summary>
    Private _objDs As clsDsTemplatelist = Nothing
    Private _StU As MelneNorSettings.MelneNorSettings
    ''' <summary>
    ''' Result of the dialog: the full path of the chosen template. It is set only together with
    ''' DialogResult.OK and stays empty after Cancel.
    ''' </summary>
    Public _tplFilename As String = String.Empty

#End Region

#Region "Defaults"
    
#End Region

#Region "Properties"

#End Region


#Region "Events"

    ''' <summary>
    ''' Delegates to GetTemplatelist. If no row is active or the file does not exist, the dialog
    ''' stays open.
    ''' </summary>
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click

        Try

            'Aktuelle Zeile übernehmen und schließen
            GetTemplatelist()

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click

        Try

            'Formular schließen
            DialogResult = System.Windows.Forms.DialogResult.Cancel
            ' Close raises FormClosing, so the layout is saved on Cancel as well.
            Close()

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub

    ''' <summary>
    ''' Runs on every way of closing the dialog. The XML file names are built as form name plus part
    ''' name, for example "dlgTemplatelist_UltraGrid1.xml", and they must match the names read in
    ''' UltraDockManagerInit and UltraGridInit.
    ''' </summary>
    Private Sub dlgTemplatelist_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        Try

            'Layout sichern
            PluginCtlImageView1.SaveLayout()

            'Layout sichern
            LayoutSaveSize(Me, clsGlobal.StU, clsGlobal.LayoutSave)
            With clsGlobal.StU
                ' The filter row height is stored under a key such as
                ' "dlgTemplatelist.UltraGrid1.RowHeight", but only when layout saving is switched
                ' on.
                If clsGlobal.LayoutSave = True Then
                    ' Grid - GridRow Height in Settings 
                    .Item(Me.Name & ".UltraGrid1.RowHeight") = UltraGrid1.DisplayLayout.Rows.FilterRow.Height
                End If
            End With

            ' Grid + Dock-Layout in xml
            If clsGlobal.LayoutSave = True Then
                ' UltraDockManager1
                Dim _s As String = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir, String.Format("{0}_{1}.xml", Me.Name, "UltraDockManager1"))
                ' Same file name that UltraDockManagerInit checks for, so the dock layout is
                ' restored on the next open.
                UltraDockManager1.SaveAsXML(_s)
                ' UltraGrid1
                _s = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir, String.Format("{0}_{1}.xml", Me.Name, UltraGrid1.Name))
                ' Once this file exists, UltraGridInit takes its saved-layout branch instead of
                ' building the default grid setup.
                UltraGrid1.DisplayLayout.SaveAsXml(_s)
            End If

            'Speicher freigeben
            _objDs.Dispose()

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub

    ''' <summary>
    ''' The order matters here. The dataset must exist before DataLoad fills it and UltraGridInit
    ''' binds it. The dock manager must be set up before its image pane caption is set. The preview
    ''' control is initialized and its layout loaded before the first row is activated.
    ''' </summary>
    Private Sub dlgTemplatelist_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try

            'Localize
            Me.Icon = clsGlobal.RmI.GetIcon(Me.Name)
            ' The {0} placeholder takes the list file path, so the title shows which list is open.
            Me.Text = clsGlobal.RmI.GetString(String.Concat(Me.Name, "_Text"), "Vorlage wählen - [{0}] ...", _xmlTemplatelist)
            OK_Button.Image = clsGlobal.RmI.GetImage("Button_Accept", clsGlobal.Size16)
            Cancel_Button.Image = clsGlobal.RmI.GetImage("Button_Cancel", clsGlobal.Size16)

            LayoutLoadSize(Me, clsGlobal.StU)

            'Cursorposition
            CursorPosition(Me)

            'Speicherallokation
            _objDs = New clsDsTemplatelist

            'Localize
            _objDs.Localize()

            'UltraDockManagerInit
            UltraDockManagerInit()
            ' The pane key is the preview control's name, the same key AfterRowActivate uses to
            ' update the caption.
            UltraDockManager1.PaneFromKey(PluginCtlImageView1.Name).Text = clsGlobal.Rm.GetString("PluginCtlImageView", "Bild")

            'DataLoad
            DataLoad()

            'Initialisieren
            Me.UltraGridInit()

            'init PluginCtlImageView
            PluginCtlImageView1.Init(Me.Name, EvteVik.EvteVik.ComDocsAppUserDir)
            'LoadLayout - Form, Splitter, UltraDockMng-Layout
            PluginCtlImageView1.LoadLayout()

            '1.Zeile aktivieren
            UGrid.FirstVisibleRowActivate(UltraGrid1)

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub

#End Region

#Region "Methods"

    'Infragistics UltraDockManager
    Private Sub UltraDockManagerInit()

        ' The Finally block pairs EndUpdate with the BeginUpdate below, even when loading the XML
        ' throws.
        Try
            'Infragistics 20.x
            UDockMng.SuspendSTAThreadWarning(UltraDockManager1)

            With UltraDockManager1
                .BeginUpdate()

                ' DockingManager (Form, Steuerelemente) aus XML laden
                Dim _s As String = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir, String.Format("{0}_{1}.xml", Me.Name, "UltraDockManager1"))
                ' Without a saved layout file, only the drag window style is set and the designer
                ' layout stays in effect.
                If System.IO.File.Exists(_s) Then
                    .LoadFromXML(_s)
                Else
                    .DragWindowStyle = Infragistics.Win.UltraWinDock.DragWindowStyle.LayeredWindowWithIndicators
                End If
            End With

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
            UltraDockManager1.EndUpdate()
        End Try

    End Sub

    ' Grid Initialisieren
    Private Sub UltraGridInit()

        ' There are two branches. If a saved grid layout exists, the grid is bound first and the
        ' saved layout is then loaded over it, with updating switched off. Otherwise the whole
        ' default setup is built in code and binding happens after the appearance settings. Both
        ' branches bind to the "Template" table.
        Try

            'GridLayout
            Dim _s As String = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir, String.Format("{0}_{1}.xml", Me.Name, UltraGrid1.Name))
            If IO.File.Exists(_s) Then

                'Gestalten
                With UltraGrid1
                    .Text = ""
                    ' Binding comes before LoadFromXml in this branch.
                    .SetDataBinding(_objDs, "Template")
                    .DisplayLayout.LoadFromXml(_s)

                    'Allgemein
                    UGrid.DefaultRowAppearanceGeneral(UltraGrid1, clsGlobal.StACam)
                    UGrid.UseFixedHeaders(UltraGrid1)

                    'Sonstige Einstellungen
                    .DisplayLayout.Override.CellMultiLine = Infragistics.Win.DefaultableBoolean.True
                    .DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.Yes
                    .DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.False
                    ' This branch forbids editing, while the default branch below allows updates.
                    .DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.False
                    .DisplayLayout.Bands(0).Columns("Template_Text").CellActivation = Infragistics.Win.UltraWinGrid.Activation.ActivateOnly
                    .DisplayLayout.Bands(0).Columns("Template_Name").CellActivation = Infragistics.Win.UltraWinGrid.Activation.ActivateOnly
                    .DisplayLayout.Override.RowSelectorHeaderStyle = Infragistics.Win.UltraWinGrid.RowSelectorHeaderStyle.ColumnChooserButton
                End With

            Else

                'Gestalten
                With UltraGrid1
                    .Text = ""

                    .DisplayLayout.ViewStyle = Infragistics.Win.UltraWinGrid.ViewStyle.SingleBand
                    .DisplayLayout.ViewStyleBand = Infragistics.Win.UltraWinGrid.ViewStyleBand.Vertical
                    .DisplayLayout.Override.SupportDataErrorInfo = Infragistics.Win.UltraWinGrid.SupportDataErrorInfo.RowsAndCells
                    .DisplayLayout.Override.DataErrorCellAppearance.ForeColor = Color.Red
                    .DisplayLayout.Override.DataErrorRowSelectorAppearance.BackColor = Color.Red
                    .DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.Yes
                    .DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.False
                    .DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.True
                    .DisplayLayout.Override.AllowMultiCellOperations = Infragistics.Win.UltraWinGrid.AllowMultiCellOperation.All
                    .DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.True
                    .DisplayLayout.Override.RowSelectorHeaderStyle = Infragistics.Win.UltraWinGrid.RowSelectorHeaderStyle.ColumnChooserButton
                    .DisplayLayout.Override.SelectTypeCol = Infragistics.Win.UltraWinGrid.SelectType.SingleAutoDrag

                    .DisplayLayout.Override.AllowColMoving = Infragistics.Win.UltraWinGrid.AllowColMoving.WithinGroup
                    .DisplayLayout.Override.AllowColSizing = Infragistics.Win.UltraWinGrid.AllowColSizing.Free
                    .DisplayLayout.Override.AllowColSwapping = Infragistics.Win.UltraWinGrid.AllowColSwapping.NotAllowed

                    .DisplayLayout.Override.AllowRowLayoutCellSpanSizing = Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing.Both
                    .DisplayLayout.Override.AllowRowLayoutColMoving = Infragistics.Win.Layout.GridBagLayoutAllowMoving.AllowSpanChange
                    .DisplayLayout.Override.AllowRowLayoutLabelSpanSizing = Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing.Both

                    .DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortMulti
                    .DisplayLayout.Override.HeaderStyle = Infragistics.Win.HeaderStyle.Standard

                    ' Uses a filter row whose default operator is Contains and which is evaluated
                    ' on each cell value change.
                    .DisplayLayout.Override.FilterUIType = Infragistics.Win.UltraWinGrid.FilterUIType.FilterRow

                    .DisplayLayout.Override.FilterOperandStyle = Infragistics.Win.UltraWinGrid.FilterOperandStyle.AddInFilterUIProvider Or Infragistics.Win.UltraWinGrid.FilterOperandStyle.DoubleDropDown
                    .DisplayLayout.Override.FilterOperatorDefaultValue = Infragistics.Win.UltraWinGrid.FilterOperatorDefaultValue.Contains
                    .DisplayLayout.Override.FilterOperatorDropDownItems = CType(32768, Infragistics.Win.UltraWinGrid.FilterOperatorDropDownItems)

                    .DisplayLayout.Override.FilterEvaluationTrigger = Infragistics.Win.UltraWinGrid.FilterEvaluationTrigger.OnCellValueChange

                    UGrid.DefaultRowAppearance(UltraGrid1, clsGlobal.StACam)
                    .SetDataBinding(_objDs, "Template")
                    UGrid.UseFixedHeaders(UltraGrid1)
                End With

            End If

            ' Applied after either branch, so both text columns are activate-only whatever a saved
            ' layout contains.
            With UltraGrid1
                .DisplayLayout.Bands(0).Columns("Template_Text").CellActivation = Infragistics.Win.UltraWinGrid.Activation.ActivateOnly
                .DisplayLayout.Bands(0).Columns("Template_Name").CellActivation = Infragistics.Win.UltraWinGrid.Activation.ActivateOnly
            End With

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub

    'DataLoad
    Private Sub DataLoad()

        ' Reads the list file into an untyped DataSet. From every table that has columns, each
        ' row's first column becomes one entry, with "/" turned into "\". For example,
        ' "C:/tpl/a.dwg" becomes "C:\tpl\a.dwg". Rows.Find skips duplicates, which relies on the
        ' Template table having a primary key, because DataRowCollection.Find throws without one.
        Try

            'Cursor setzen
            Me.UseWaitCursor = True

            'Alle Zeilen löschen
            _objDs.Clear()

            'Neues Dataset anlegen
            Dim ds As New DataSet

            'Dateinamen in Dataset einlesen
            If IO.File.Exists(_xmlTemplatelist) Then
                ' A missing list file leaves ds without tables, so the grid stays empty and no
                ' message appears.
                ds.ReadXml(_xmlTemplatelist)
            End If

            'Alle Tabellen durchgehen
            For Each dt As DataTable In ds.Tables

                'Alle Spalten abfragen
                If dt.Columns.Count > 0 Then

                    'Alle Zeilen durchgehen
                    For Each dr As DataRow In dt.Rows

                        'Dateinamen aufbereiten
                        Dim strTpl As String = dr.Item(0).ToString.Replace("/", "\")
                        If _objDs.Tables("Template").Rows.Find(strTpl) Is Nothing Then
                            ' Template_Name is left as DBNull here and is filled in by the next
                            ' loop.
                            _objDs.Tables("Template").Rows.Add(strTpl, DBNull.Value)
                        End If
                    Next
                End If
            Next

            'Alle Dateinamen bearbeiten
            For Each dr As DataRow In _objDs.Tables("Template").Rows

                'Dateiname ohne Pfad und Erweiterung
                Try
                    ' Derives the name shown for each entry, for example "C:\tpl\a.dwg" gives "a".
                    ' If one row throws, that name stays DBNull and the loop continues.
                    dr.Item("Template_Name") = System.IO.Path.GetFileNameWithoutExtension(dr.Item("Template_Text").ToString)
                Catch ex As Exception

                End Try
            Next

            'Datensatz akzeptieren
            _objDs.AcceptChanges()

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
            'Cursor zurücksetzen
            Me.UseWaitCursor = False
        End Try

    End Sub

    'Mit Doppelklick Zeile übernehmen
    Private Sub UltraGrid1_DoubleClickRow(ByVal sender As System.Object, ByVal e As Infragistics.Win.UltraWinGrid.DoubleClickRowEventArgs) Handles UltraGrid1.DoubleClickRow
        ' Takes the same path as the OK button.
        GetTemplatelist()
    End Sub

    'Aktuelle Zeile übernehmen und schließen
    Private Sub GetTemplatelist()
        Try
            With UltraGrid1
                ' With no active row (for example an empty list), nothing happens and the dialog
                ' stays open.
                If .ActiveRow Is Nothing Then Return

                ' The full path is read from the DataRow behind the active grid row, not from the
                ' displayed cell.
                Dim newTpl As String = CStr(NZ(CType(.ActiveRow.ListObject, DataRowView).Row.Item("Template_Text"), ""))
                ' Only an existing file is accepted. A listed but missing file leaves _tplFilename
                ' unchanged and the dialog open, with no message.
                If System.IO.File.Exists(newTpl) Then

                    'Dateiname weitermelden
                    _tplFilename = newTpl

                    'Formular schließen
                    DialogResult = System.Windows.Forms.DialogResult.OK
                    Close()
                End If

            End With

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Keeps the preview in step with the grid. A data row puts its name into the pane caption, for
    ''' example "Bild - [a]" with the default resource text, and loads its file into the preview.
    ''' Any other row, such as the filter row, resets the caption and clears the preview.
    ''' </summary>
    Private Sub UltraGrid1_AfterRowActivate(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UltraGrid1.AfterRowActivate

        Try
            Dim ultraGrid As Infragistics.Win.UltraWinGrid.UltraGrid = CType(sender, Infragistics.Win.UltraWinGrid.UltraGrid)

            If ultraGrid.ActiveRow Is Nothing Then Return

            If ultraGrid.ActiveRow.IsDataRow Then

                UltraDockManager1.PaneFromKey(PluginCtlImageView1.Name).Text = clsGlobal.Rm.GetString("PluginCtlImageView", "Bild") + String.Format(" - [{0}]", ultraGrid.ActiveRow.Cells("Template_Name").Value)

                'Grafik anzeigen
                PluginCtlImageView1.Filename = CType(ultraGrid.ActiveRow.Cells("Template_Text").Value, String)

            Else

                UltraDockManager1.PaneFromKey(PluginCtlImageView1.Name).Text = clsGlobal.Rm.GetString("PluginCtlImageView", "Bild")

                'Grafik löschen
                PluginCtlImageView1.Filename = ""

            End If

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try

    End Sub

#End Region

End Class
