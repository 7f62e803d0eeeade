' A toolbar that filters an Infragistics grid with one search text across many columns: the user
' types a pattern, and Apply, Return, Tab or leaving the strip turns it into OR-joined LIKE
' conditions over the columns of the grid's first band. Init must run after construction, because
' it binds the grid and resource manager and sets captions, images and the text box's colours and
' font. The control does not filter rows itself. It builds a parameterised SQL fragment, a
' parameter dictionary and a readable filter text, and passes them to listeners through
' FilterApply. Clearing or closing resets that state and raises FilterRemove, and the settings
' dialog changes the wildcard and column rules used by the next apply.
Imports Infragistics.Win.UltraWinGrid

Public Class ctlFilterOverColumns
    Inherits ToolStrip

    Public Event FilterApply(sender As Object, e As clsFilterOverColumnsEventArgs)
    Public Event FilterRemove(sender As Object, e As clsFilterOverColumnsEventArgs)

    Private WithEvents tsi_FilterClear As ToolStripButton = Nothing
    Private WithEvents tsi_FilterTextBox As ToolStripSpringTextBox = Nothing
    Private WithEvents tsi_FilterClose As ToolStripButton = Nothing
    Private WithEvents tsi_FilterSettings As ToolStripButton = Nothing
    Private WithEvents tsi_FilterApply As ToolStripButton = Nothing

    Private _ug As UltraGrid = Nothing
    Private _rm As MelneNorResources.MelneNorResourceManager = Nothing

    ''' <summary>
    ''' Default frwOff passes the typed text through unchanged, while frwBoth and frwEnd make
    ''' FilterApplyToGrid add % wildcards.
    ''' </summary>
    Private _FilterWildcardMode As clsPGAllUsersSettings.enumFilterRowWildcard = clsPGAllUsersSettings.enumFilterRowWildcard.frwOff
    ''' <summary>
    ''' FilterApplyToGrid picks columns by this value: 0 takes visible string columns, 1 all visible
    ''' columns, 2 all string columns including hidden ones, and 3 every column. Any other value
    ''' uses the keys in _FilterColumns.
    ''' </summary>
    Private _FilterMode As Integer = 0
    ''' <summary>
    ''' Column keys are read only when FilterMode is outside 0 to 3. When the list is Nothing in
    ''' that mode, no column matches and the filter ends up off.
    ''' </summary>
    Private _FilterColumns As List(Of String) = Nothing

    ''' <summary>
    ''' Last applied state. _FilterText is compared with the text box to detect edits, and the SQL,
    ''' row text and dictionary are rebuilt together on every apply or clear.
    ''' </summary>
    Private _FilterOn As Boolean
    Private _FilterText As String = String.Empty
    Private _FilterDicPar As MelneNorSerializable.SerializableDictionary(Of String, Object)
    Private _FilterRow As String = String.Empty
    Private _FilterSql As String = String.Empty

    Public Property FilterWildcardMode() As clsPGAllUsersSettings.enumFilterRowWildcard
        Get
            Return _FilterWildcardMode
        End Get
        Set(ByVal value As clsPGAllUsersSettings.enumFilterRowWildcard)
            _FilterWildcardMode = value
        End Set
    End Property

    Public Property FilterMode() As Integer
        Get
            Return _FilterMode
        End Get
        Set(ByVal value As Integer)
            _FilterMode = value
        End Set
    End Property

    Public Property FilterColumns() As List(Of String)
        Get
            Return _FilterColumns
        End Get
        Set(ByVal value As List(Of String))
            _FilterColumns = value
        End Set
    End Property

    Public Property FilterOn As Boolean
        Get
            Return _FilterOn
        End Get
        Set(ByVal value As Boolean)
            _FilterOn = value
        End Set
    End Property

    ''' <summary>
    ''' Setting the text also fills the text box, so FilterApplyToGrid_Before sees no change and
    ''' does not apply again. The SQL, row text and dictionary are not rebuilt here.
    ''' </summary>
    Public Property FilterText As String
        Get
            Return _FilterText
        End Get
        Set(ByVal value As String)
            If IsNothing(value) Then value = String.Empty
            _FilterText = value
            tsi_FilterTextBox.Text = value
        End Set
    End Property

    Public Property FilterDicPar As MelneNorSerializable.SerializableDictionary(Of String, Object)
        Get
            Return _FilterDicPar
        End Get
        Set(ByVal value As MelneNorSerializable.SerializableDictionary(Of String, Object))
            _FilterDicPar = value
        End Set
    End Property

    ''' <summary>
    ''' Mirrors FilterApplyToGrid, which also shows the readable condition as the text box tooltip.
    ''' </summary>
    Public Property FilterRow As String
        Get
            Return _FilterRow
        End Get
        Set(ByVal value As String)
            If IsNothing(value) Then value = String.Empty
            _FilterRow = value
            tsi_FilterTextBox.ToolTipText = value
        End Set
    End Property

    Public Property FilterSql As String
        Get
            Return _FilterSql
        End Get
        Set(ByVal value As String)
            _FilterSql = value
        End Set
    End Property
    ' ##############################################################################################################################

    Public Sub New()
        MyBase.New()
        ' Lets keyboard navigation reach the strip so the filter text box can get focus.
        MyBase.TabStop = True
        Call Initialize()
    End Sub

    Private Sub Initialize()
        Try
            Name = "FilterOverColumns"

            ' Init picks resource keys by these item names, so renaming an item leaves it without
            ' caption or image.
            tsi_FilterClear = New System.Windows.Forms.ToolStripButton("Filter Clear", Nothing, Nothing, "tsi_FilterClear")
            tsi_FilterClear.Alignment = ToolStripItemAlignment.Left
            tsi_FilterClear.DisplayStyle = ToolStripItemDisplayStyle.Image
            Items.Add(tsi_FilterClear)

            tsi_FilterTextBox = New ToolStripSpringTextBox()
            tsi_FilterTextBox.Name = "tsi_FilterText"
            ' Keeps Tab and Return in the text box rather than letting the form act on them.
            ' ProcessCmdKey turns both keys into an apply.
            tsi_FilterTextBox.AcceptsTab = True
            tsi_FilterTextBox.AcceptsReturn = True
            Items.Add(tsi_FilterTextBox)

            tsi_FilterClose = New System.Windows.Forms.ToolStripButton("Filter beenden", Nothing, Nothing, "tsi_FilterClose")
            ' Right-aligned items are placed from the right edge inward in the order added, so
            ' Close ends up rightmost, then Settings, then Apply.
            tsi_FilterClose.Alignment = ToolStripItemAlignment.Right
            tsi_FilterClose.DisplayStyle = ToolStripItemDisplayStyle.Image
            Items.Add(tsi_FilterClose)

            tsi_FilterSettings = New System.Windows.Forms.ToolStripButton("Filter Settings", Nothing, Nothing, "tsi_FilterSettings")
            tsi_FilterSettings.Alignment = ToolStripItemAlignment.Right
            tsi_FilterSettings.DisplayStyle = ToolStripItemDisplayStyle.Image
            Items.Add(tsi_FilterSettings)

            tsi_FilterApply = New System.Windows.Forms.ToolStripButton("Filter Anwenden", Nothing, Nothing, "tsi_FilterApply")
            tsi_FilterApply.Alignment = ToolStripItemAlignment.Right
            tsi_FilterApply.DisplayStyle = ToolStripItemDisplayStyle.Image
            Items.Add(tsi_FilterApply)

            Dock = DockStyle.Top
            Stretch = True
            ' Empty image list that Init fills, and each button's ImageKey points into it.
            Me.ImageList = New ImageList()

        Catch ex As Exception
            MsgBox(ex.ToString(), MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Buttons get a caption, a matching tooltip and a 24-size image through resource keys chosen
    ''' by item name. The spring text box takes its colours and font from the grid's layout so it
    ''' matches the grid's filter row.
    ''' </summary>
    Public Sub Init(ByRef ug As UltraGrid, ByRef rm As MelneNorResources.MelneNorResourceManager)
        Try
            _ug = ug
            _rm = rm

            Dim strResKey = ""
            Dim strItKey = ""
            For Each it As Global.System.Windows.Forms.ToolStripItem In Items
                If TypeOf it Is System.Windows.Forms.ToolStripButton Then
                    If it.Name = "tsi_FilterClear" Then
                        strResKey = "ToolRowFilterClear_Caption"
                        strItKey = "ToolRowFilterClear"

                    ElseIf it.Name = "tsi_FilterClose" Then
                        strResKey = "ToolFilterOff_Caption"
                        strItKey = "ToolFilterOff"

                    ElseIf it.Name = "tsi_FilterSettings" Then
                        strResKey = "ToolSettings_Caption"
                        strItKey = "ToolSettings"

                    ElseIf it.Name = "tsi_FilterApply" Then
                        strResKey = "ToolFilterOn_Caption"
                        strItKey = "ToolFilterOn"
                    End If

                    it.Text = _rm.GetString(strResKey)
                    it.ToolTipText = _rm.GetString(strResKey)

                    ' The image is stored under the item key and the button then refers to it by
                    ' that key.
                    ImageList.Images.Add(strItKey, _rm.GetImage(strItKey, clsGlobal.Size24))
                    it.ImageKey = strItKey

                ElseIf TypeOf it Is ToolStripSpringTextBox Then
                    Dim itt As ToolStripSpringTextBox = it

                    ' Back colour is copied only when the filter row appearance has a real colour.
                    ' An empty or transparent one leaves the text box at its default.
                    If Not IsNothing(ug.DisplayLayout.Override.FilterRowAppearance) AndAlso
                        ug.DisplayLayout.Override.FilterRowAppearance.BackColor <> Nothing AndAlso
                        ug.DisplayLayout.Override.FilterRowAppearance.BackColor <> Color.Transparent Then

                        itt.BackColor = ug.DisplayLayout.Override.FilterRowAppearance.BackColor
                    End If

                    'Eigenes forecolor nehmen, sonst schutzrahmenschrift der zelle übernehmen.
                    If Not IsNothing(ug.DisplayLayout.Override.FilterRowAppearance) AndAlso ug.DisplayLayout.Override.FilterRowAppearance.ForeColor <> Nothing Then
                        itt.ForeColor = ug.DisplayLayout.Override.FilterRowAppearance.ForeColor
                    End If

                    ' Font choice, in order: the grid's font name with its size, then the size
                    ' alone on the text box's own family, then the global font size. When the grid
                    ' has no appearance font data, the grid's Font is used.
                    If Not IsNothing(ug.DisplayLayout.Appearance) AndAlso Not IsNothing(ug.DisplayLayout.Appearance.FontData) Then
                        If Not IsNothing(ug.DisplayLayout.Appearance.FontData.Name) AndAlso ug.DisplayLayout.Appearance.FontData.SizeInPoints > 0 Then
                            itt.Font = New Font(ug.DisplayLayout.Appearance.FontData.Name, ug.DisplayLayout.Appearance.FontData.SizeInPoints)

                        ElseIf ug.DisplayLayout.Appearance.FontData.SizeInPoints > 0 Then
                            itt.Font = New Font(itt.Font.FontFamily, ug.DisplayLayout.Appearance.FontData.SizeInPoints)

                        ElseIf clsGlobal.FontSize > 0 Then
                            itt.Font = New Font(itt.Font.FontFamily, clsGlobal.FontSize)
                        End If

                    Else
                        itt.Font = ug.Font
                    End If
                    itt = Nothing
                End If
            Next

        Catch ex As Exception
            MsgBox(ex.ToString(), MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub tsi_FilterApply_Click(sender As Object, e As EventArgs) Handles tsi_FilterApply.Click
        Try
            Call FilterApplyToGrid()

        Catch ex As Exception
            MsgBox(ex.ToString(), MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub tsi_FilterClear_Click(sender As Object, e As EventArgs) Handles tsi_FilterClear.Click
        Try
            Call FilterClearToGrid()

        Catch ex As Exception
            MsgBox(ex.ToString(), MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub tsi_FilterSettings_Click(sender As Object, e As EventArgs) Handles tsi_FilterSettings.Click
        Try
            ' Settings are copied back only on OK. No apply runs here, so the change takes effect
            ' at the next apply.
            Using _dlg As New dlgFilterOverColumns()
                _dlg.FilterWildcardMode = _FilterWildcardMode
                _dlg.FilterMode = _FilterMode
                _dlg.FilterColumns = _FilterColumns
                If _dlg.ShowDialog(Me) = DialogResult.OK Then
                    _FilterWildcardMode = _dlg.FilterWildcardMode
                    _FilterMode = _dlg.FilterMode
                    _FilterColumns = _dlg.FilterColumns
                End If
            End Using

        Catch ex As Exception
            MsgBox(ex.ToString(), MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Return applies the filter if the text changed and returns True, so the key is consumed. Tab
    ''' also applies if changed but falls through to the base, so focus still moves on.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
        If tsi_FilterTextBox.Focused Then
            Select Case (CInt(keyData))
                Case Keys.Return
                    keyData = Keys.Tab
                    Call FilterApplyToGrid_Before()
                    Return True

                Case Keys.Tab
                    Call FilterApplyToGrid_Before()
            End Select
        End If

        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    Private Sub tsi_FilterClose_Click(sender As Object, e As EventArgs) Handles tsi_FilterClose.Click
        Try
            ' The bar is hidden before clearing, so the FilterRemove arguments carry Visible =
            ' False and listeners can tell closing from clearing.
            Visible = False
            Call FilterClearToGrid()

        Catch ex As Exception
            MsgBox(ex.ToString(), MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the box, adds wildcards, builds one LIKE condition per chosen column and raises
    ''' FilterApply. Empty text goes to FilterClearToGrid instead, so FilterRemove is raised rather
    ''' than FilterApply.
    ''' </summary>
    Friend Sub FilterApplyToGrid()
        Try
            _FilterText = tsi_FilterTextBox.TextBox.Text

            Dim filterKeywordNormalized = _FilterText
            If (_FilterText.Length = 0) Then
                Call FilterClearToGrid()
                Return
            End If

            ' Example: "abc" becomes "%abc%" under frwBoth and "abc%" under frwEnd. "%abc" under
            ' frwBoth only gets the trailing %, giving "%abc%".
            If (_FilterWildcardMode = clsPGAllUsersSettings.enumFilterRowWildcard.frwBoth) Then
                If (filterKeywordNormalized.StartsWith("%") = False) Then
                    filterKeywordNormalized = "%" + filterKeywordNormalized
                End If
                If (filterKeywordNormalized.EndsWith("%") = False) Then
                    filterKeywordNormalized = filterKeywordNormalized + "%"
                End If

            ElseIf (_FilterWildcardMode = clsPGAllUsersSettings.enumFilterRowWildcard.frwEnd) Then
                If (filterKeywordNormalized.EndsWith("%") = False) Then
                    filterKeywordNormalized = filterKeywordNormalized + "%"
                End If
            End If

            ' The padded text is written back so the box equals _FilterText. Otherwise
            ' FilterApplyToGrid_Before would see a difference and apply again on every Tab or
            ' Leave. The selection is restored only if the box had focus.
            If (filterKeywordNormalized.Equals(_FilterText) = False) Then
                _FilterText = filterKeywordNormalized
                Dim _hasFocus = tsi_FilterTextBox.TextBox.Focused
                tsi_FilterTextBox.TextBox.Text = _FilterText
                If _hasFocus Then
                    tsi_FilterTextBox.TextBox.SelectAll()
                End If
            End If

            '###

            If _FilterDicPar Is Nothing Then _FilterDicPar = New MelneNorSerializable.SerializableDictionary(Of String, Object)()
            ' The dictionary object is reused and cleared in place rather than replaced.
            _FilterDicPar.Clear()
            _FilterRow = String.Empty
            _FilterSql = String.Empty
            Dim _listSql As New List(Of String)(), _listRow As New List(Of String)()
            ' Numbers parameters @C1, @C2 and so on, in column order. Example in mode 0 with
            ' visible string columns Name and City and an integer column Age: the SQL becomes
            ' "Name LIKE @C1 OR City LIKE @C2", and both parameters hold the same text.
            Dim count As Integer = 0

            For Each col As UltraGridColumn In _ug.DisplayLayout.Bands(0).Columns
                ' Columns whose key starts with FK_ are skipped in every mode, including the
                ' custom list.
                If Not col.Key.StartsWith("FK_") Then
                    If FilterMode = 0 Then
                        ' Mode = String - Only
                        If col.DataType Is GetType(String) AndAlso Not col.Hidden Then
                            count = count + 1
                            ' The SQL side uses the column key with a parameter. The readable side
                            ' uses the header caption with the text inlined in quotes, for display
                            ' only.
                            _FilterDicPar.Add(String.Format("@C{0}", count), _FilterText)
                            _listSql.Add(String.Format("{0} LIKE @C{1}", col.Key, count))
                            _listRow.Add(String.Format("[{0}] LIKE ""{1}""", col.Header.Caption, _FilterText))
                        End If
                    ElseIf FilterMode = 1 Then
                        ' Mode = All
                        If Not col.Hidden Then
                            count = count + 1
                            _FilterDicPar.Add(String.Format("@C{0}", count), _FilterText)
                            _listSql.Add(String.Format("{0} LIKE @C{1}", col.Key, count))
                            _listRow.Add(String.Format("[{0}] LIKE ""{1}""", col.Header.Caption, _FilterText))
                        End If
                    ElseIf FilterMode = 2 Then
                        ' Mode = String-Columns
                        If col.DataType Is GetType(String) Then
                            count = count + 1
                            _FilterDicPar.Add(String.Format("@C{0}", count), _FilterText)
                            _listSql.Add(String.Format("{0} LIKE @C{1}", col.Key, count))
                            _listRow.Add(String.Format("[{0}] LIKE ""{1}""", col.Header.Caption, _FilterText))
                        End If
                    ElseIf FilterMode = 3 Then
                        ' Mode = All-Columns
                        count = count + 1
                        _FilterDicPar.Add(String.Format("@C{0}", count), _FilterText)
                        _listSql.Add(String.Format("{0} LIKE @C{1}", col.Key, count))
                        _listRow.Add(String.Format("[{0}] LIKE ""{1}""", col.Header.Caption, _FilterText))
                    Else
                        ' Mode = CustomList
                        If Not _FilterColumns Is Nothing AndAlso _FilterColumns.Contains(col.Key) Then
                            count = count + 1
                            _FilterDicPar.Add(String.Format("@C{0}", count), _FilterText)
                            _listSql.Add(String.Format("{0} LIKE @C{1}", col.Key, count))
                            _listRow.Add(String.Format("[{0}] LIKE ""{1}""", col.Header.Caption, _FilterText))
                        End If
                    End If
                End If
            Next

            ' When no column matched, FilterOn is False and the SQL and row text stay empty, yet
            ' FilterApply is still raised rather than FilterRemove.
            If _FilterDicPar.Count = 0 Then
                _FilterOn = False
            Else
                _FilterSql = String.Join(" OR ", _listSql.ToArray())
                _FilterRow = String.Join(" OR ", _listRow.ToArray())
                _FilterOn = True
            End If

            tsi_FilterTextBox.ToolTipText = _FilterRow

            RaiseEvent FilterApply(Me, New clsFilterOverColumnsEventArgs(Visible, _FilterWildcardMode, _FilterMode,
                                                                         _FilterText, _FilterRow, _FilterSql, _FilterDicPar, _FilterOn))

        Catch ex As Exception
            MsgBox(ex.ToString(), MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Empties the box and all filter state, then raises FilterRemove. The dictionary is created if
    ''' missing so the event arguments always carry one.
    ''' </summary>
    Private Sub FilterClearToGrid()
        Try
            tsi_FilterTextBox.TextBox.Clear()
            tsi_FilterTextBox.ToolTipText = ""

            _FilterOn = False
            _FilterText = String.Empty
            _FilterRow = String.Empty
            _FilterSql = String.Empty
            If _FilterDicPar Is Nothing Then _FilterDicPar = New MelneNorSerializable.SerializableDictionary(Of String, Object)()
            _FilterDicPar.Clear()

            RaiseEvent FilterRemove(Me, New clsFilterOverColumnsEventArgs(Visible, _FilterWildcardMode, _FilterMode,
                                                                          _FilterText, _FilterRow, _FilterSql, _FilterDicPar, _FilterOn))
        Catch ex As Exception
            MsgBox(ex.ToString(), MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Applies a pending edit when focus leaves the strip, so typed text is not lost without
    ''' pressing Return.
    ''' </summary>
    Private Sub ctlFilterOverColumns_Leave(sender As Object, e As EventArgs) Handles Me.Leave
        Try
            Call FilterApplyToGrid_Before()

        Catch ex As Exception
            MsgBox(ex.ToString(), MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Gate shared by Return, Tab and Leave: the filter is rebuilt only when the box differs from
    ''' the last applied text. This keeps repeated key presses from raising FilterApply again.
    ''' </summary>
    Private Sub FilterApplyToGrid_Before()
        Try
            If Not tsi_FilterTextBox.TextBox.Text.Equals(_FilterText) Then
                Call FilterApplyToGrid()
            End If

        Catch ex As Exception
            MsgBox(ex.ToString(), MsgBoxStyle.Critical)
        End Try
    End Sub

#Region "Helperklasse für Filtertextbox - frei um Rest ausfüllen zu können"

    ''' <summary>
    ''' A text box that takes whatever width the other items on the strip leave free.
    ''' </summary>
    Friend Class ToolStripSpringTextBox
        Inherits System.Windows.Forms.ToolStripTextBox

        ''' <summary>
        ''' Example: display width 600, overflow hidden, four buttons of width 30 with horizontal
        ''' margin 2, so 600 - 4 * 32 = 472. Subtracting the text box's own margin of 2 leaves 470,
        ''' which is used if it is not below the default width.
        ''' </summary>
        Public Overrides Function GetPreferredSize(ByVal constrainingSize As System.Drawing.Size) As System.Drawing.Size
            ' Use the default size if the text box is on the overflow menu or is in a vertical ToolStrip.
            If Me.IsOnOverflow OrElse Me.Owner.Orientation = Windows.Forms.Orientation.Vertical Then
                Return Me.DefaultSize
            End If

            ' Get the available width for the control available by subtracting the width of the other 
            ' ToolStripItems that aren't on the overflow menu, the margins of this item and the grip width.
            Dim availableWidth = Me.Owner.DisplayRectangle.Width
            If Me.Owner.OverflowButton.Visible Then
                availableWidth = availableWidth - Me.Owner.OverflowButton.Width - Me.Owner.OverflowButton.Margin.Horizontal
            End If

            Dim springItemCount As Integer = 0

            For Each item As ToolStripItem In Me.Owner.Items
                ' Ignore items on the overflow menu.
                If item.IsOnOverflow Then
                    Continue For
                End If

                ' Spring items give up only their margins here, since their own width is what is
                ' being computed.
                If TypeOf item Is ToolStripSpringTextBox Then
                    springItemCount = springItemCount + 1
                    availableWidth = availableWidth - item.Margin.Horizontal
                Else
                    availableWidth = availableWidth - item.Width - item.Margin.Horizontal
                End If
            Next

            ' Several spring boxes split the remaining width evenly, with CInt rounding the
            ' quotient.
            If springItemCount > 1 Then
                ' Divide the available width by the number of TextBoxSpringItems in the ToolStrip.
                availableWidth = CInt(availableWidth / springItemCount)
            End If

            ' If the available width is less than the default width, use the default width before
            ' the item will be placed on the overflow menu.
            If (availableWidth < Me.DefaultSize.Width) Then
                availableWidth = Me.DefaultSize.Width
            End If

            ' Retrieve the preferred size from the base class, but change the width to the calculated width.
            Dim preferredSize = MyBase.GetPreferredSize(constrainingSize)
            preferredSize.Width = availableWidth

            Return preferredSize
        End Function

        ' Mono's host leaves the text box at its default width in the middle of the item: it takes the item's width.
        Protected Overrides Sub OnBoundsChanged()
            Control.Width = Width
            MyBase.OnBoundsChanged()
        End Sub
    End Class

#End Region
End Class
