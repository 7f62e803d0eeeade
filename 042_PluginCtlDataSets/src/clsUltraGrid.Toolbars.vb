' Sets input masks on grid columns and builds an Infragistics toolbars manager from tool and
' toolbar definitions held in code, merged with a saved XML layout. SetColMaskInput takes a mask
' from a data row's MaskInput column. Failing that, it gives DateTime columns a fixed date and
' long-time mask and clears masks on other columns. clsUTbsMng.Init loads the layout file if there
' is one, marks which definitions it already holds through UExist, and then creates the rest and
' fills in their child lists. Code works the other way: it writes VB source that rebuilds the
' current manager as cUT, cUB and cUTP dictionaries plus an Init call, and puts that source on the
' clipboard.
Imports System.Data.Common

Imports PluginCtlDataSets.clsGlobalDs

Imports LorvotroUltraGridHelper

Imports BrariTro
Imports JalleLia
Imports EvteVik
Imports GalbeVex

Imports Infragistics.Win
Imports Infragistics.Win.UltraWinGrid

Partial Public Class clsUltraGrid
  Public Enum enumGridLayoutMode
    Table
    Detail
  End Enum

  '5.0.0.0
  Public Shared Sub SetColMaskInput(ByRef dr As DataRow, ByRef ugCol As UltraGridColumn)
    ' A mask is taken from the row only when the table has a MaskInput column and its value is
    ' non-null and non-blank after trimming; a value of "   " falls through to the DateTime or
    ' reset branch.
    If dr.Table.Columns.Contains("MaskInput") AndAlso dr("MaskInput") IsNot DBNull.Value AndAlso dr("MaskInput").ToString.Trim.Length > 0 Then
      '5.0.0.1
      If (ugCol.Format IsNot Nothing) Then ugCol.ResetFormat()
      '/

      ugCol.MaskInput = dr("MaskInput")
      ' Raw keeps literal and prompt characters out of the stored value, while IncludeBoth shows
      ' both in the cell.
      ugCol.MaskDataMode = Infragistics.Win.UltraWinMaskedEdit.MaskMode.Raw
      ugCol.MaskDisplayMode = Infragistics.Win.UltraWinMaskedEdit.MaskMode.IncludeBoth
    Else
      If ugCol.DataType Is GetType(System.DateTime) Then
        '6.0.0.10
        If (ugCol.Format IsNot Nothing) Then ugCol.ResetFormat()
        ' Without a row mask, a DateTime column still gets a date plus long-time mask, and its
        ' Format is reset first, as in the row-mask branch.
        ugCol.MaskInput = "{date} {longtime}"
        ugCol.MaskDataMode = Infragistics.Win.UltraWinMaskedEdit.MaskMode.Raw
        ugCol.MaskDisplayMode = Infragistics.Win.UltraWinMaskedEdit.MaskMode.IncludeBoth
        '/
      Else
        ' Any other column loses its mask and both mask modes, so a column set up again from a row
        ' without MaskInput does not keep an earlier mask.
        ugCol.ResetMaskInput()
        ugCol.ResetMaskDataMode()
        ugCol.ResetMaskDisplayMode()
      End If
    End If
  End Sub

  '6.0.0.8
  Public Shared Sub SetColDateTimeMaskInput(ByRef ugCol As UltraGridColumn)
    ' Unlike SetColMaskInput, this leaves non-DateTime columns untouched and also sets the Edit
    ' style on the column.
    If ugCol.DataType Is GetType(System.DateTime) Then
      ugCol.Style = ColumnStyle.Edit
      '6.0.0.10
      If (ugCol.Format IsNot Nothing) Then ugCol.ResetFormat()
      ugCol.MaskInput = "{date} {longtime}"
      ugCol.MaskDataMode = Infragistics.Win.UltraWinMaskedEdit.MaskMode.Raw
      ugCol.MaskDisplayMode = Infragistics.Win.UltraWinMaskedEdit.MaskMode.IncludeBoth
      '/
    End If
  End Sub
  '/
End Class

''' <summary>
''' Shared helpers that keep a toolbars manager in step with dictionaries of tool and toolbar
''' definitions keyed by their manager keys.
''' </summary>
Public Class clsUTbsMng
  '*** Init
  Public Shared Sub Init(ByRef UTbsMng As Infragistics.Win.UltraWinToolbars.UltraToolbarsManager, ByRef dUT As Dictionary(Of String, cUT), ByRef dUB As Dictionary(Of String, cUB), ByVal layFile As String)
    Dim i As Integer
    Dim t As Infragistics.Win.UltraWinToolbars.ToolBase
    Dim j As Integer
    Dim b As Infragistics.Win.UltraWinToolbars.UltraToolbar

    ' With no saved layout, only the large-image flags come from clsGlobal, every definition keeps
    ' UExist False, and all of them are created below.
    If Not System.IO.File.Exists(layFile) Then
      With UTbsMng
        .UseLargeImagesOnMenu = clsGlobal.UTbsUseLargeImagesOn
        .UseLargeImagesOnToolbar = clsGlobal.UTbsUseLargeImagesOn
      End With
    Else
      UTbsMng.LoadFromXml(layFile)

      ' The loop counts down so that removing a tool does not shift indexes not yet visited. Keys
      ' that start with Plugin are left alone; any other saved tool missing from dUT is removed,
      ' and those found get UExist True so they are not created twice.
      For i = UTbsMng.Tools.Count - 1 To 0 Step -1
        t = UTbsMng.Tools(i)
        If Not t.Key.StartsWith("Plugin") Then
          If dUT.ContainsKey(t.Key) Then
            dUT(t.Key).UExist = True
          Else
            UTbsMng.Tools.Remove(t)
          End If
        End If
      Next

      ' Toolbars are only marked and never removed, so a saved toolbar that is not in dUB stays in
      ' the manager.
      For j = UTbsMng.Toolbars.Count - 1 To 0 Step -1
        b = UTbsMng.Toolbars(j)
        If Not b.Key.StartsWith("Plugin") Then
          If dUB.ContainsKey(b.Key) Then dUB(b.Key).UExist = True
        End If
      Next
    End If

    ' These settings come after loading, so they override whatever the layout file held.
    With UTbsMng
      .ImageSizeSmall = New System.Drawing.Size(16, 16)
      .ImageSizeLarge = New System.Drawing.Size(24, 24)

      .MdiMergeable = False
    End With
    '/

    '*** ToolBase
    Dim tk As KeyValuePair(Of String, cUT)
    Dim newt As Infragistics.Win.UltraWinToolbars.ToolBase
    For Each tk In dUT
      ' Only definitions not found in the layout are created, and only the five tool types tested
      ' below produce a new tool.
      If Not tk.Value.UExist Then
        newt = Nothing
        If tk.Value.UToolType = enumToolType.ButtonTool Then
          newt = New Infragistics.Win.UltraWinToolbars.ButtonTool(tk.Key)
        ElseIf tk.Value.UToolType = enumToolType.StateButtonTool Then
          newt = New Infragistics.Win.UltraWinToolbars.StateButtonTool(tk.Key)
        ElseIf tk.Value.UToolType = enumToolType.PopupMenuTool Then
          newt = New Infragistics.Win.UltraWinToolbars.PopupMenuTool(tk.Key)
        ElseIf tk.Value.UToolType = enumToolType.MdiWindowListTool Then
          newt = New Infragistics.Win.UltraWinToolbars.MdiWindowListTool(tk.Key)
        ElseIf tk.Value.UToolType = enumToolType.TextBoxTool Then
          newt = New Infragistics.Win.UltraWinToolbars.TextBoxTool(tk.Key)
        End If

        With newt
          .SharedProps.DisplayStyle = tk.Value.UDisplayStyle
          .SharedProps.Shortcut = tk.Value.UShortcut
        End With

        UTbsMng.Tools.Add(newt)
      End If

      ' Children are added when the child was not in the layout or the menu itself is new.
      ' Example: the saved layout holds menu File but not its child Exit, so File keeps its saved
      ' children and gains Exit. Or does not short-circuit, so every child key must be in dUT even
      ' for a new menu.
      If tk.Value.UToolType = enumToolType.PopupMenuTool AndAlso tk.Value.UTools IsNot Nothing Then
        Dim pmt As Infragistics.Win.UltraWinToolbars.PopupMenuTool = UTbsMng.Tools(tk.Key)
        For Each utp As cUTP In tk.Value.UTools
          If Not dUT(utp.UKey).UExist Or Not tk.Value.UExist Then pmt.Tools.AddTool(utp.UKey).CustomizedIsFirstInGroup = utp.UIsFirstInGroup
        Next
      End If
    Next
    '/

    '*** Toolbar
    Dim bk As KeyValuePair(Of String, cUB)
    Dim newb As Infragistics.Win.UltraWinToolbars.UltraToolbar
    Dim toolb As Infragistics.Win.UltraWinToolbars.UltraToolbar
    For Each bk In dUB
      ' A new toolbar takes its docking from the definition; IsMainMenuBar is only ever set to
      ' True here.
      If Not bk.Value.UExist Then
        newb = UTbsMng.Toolbars.AddToolbar(bk.Key)
        With newb
          .DockedPosition = bk.Value.UDockedPosition
          .DockedColumn = bk.Value.UDockedColumn
          .DockedRow = bk.Value.UDockedRow
          If bk.Value.UIsMainMenuBar Then .IsMainMenuBar = bk.Value.UIsMainMenuBar
        End With
        newb = Nothing
      End If

      ' The same child rule as for popup menus applies. Tools were all created in the loop above,
      ' so AddTool can find each child by key.
      If bk.Value.UTools IsNot Nothing Then
        toolb = UTbsMng.Toolbars(bk.Key)
        For Each utp As cUTP In bk.Value.UTools
          If Not dUT(utp.UKey).UExist Or Not bk.Value.UExist Then toolb.Tools.AddTool(utp.UKey).CustomizedIsFirstInGroup = utp.UIsFirstInGroup
        Next
      End If
    Next
    '/
  End Sub

  '*** Code
  Public Shared Sub Code(ByRef UTbsMng As Infragistics.Win.UltraWinToolbars.UltraToolbarsManager)
    ' Produces source in the shape that Init expects, describing the manager as it stands now.
    Dim s As New System.Text.StringBuilder

    s.AppendLine("Dim dUT As New Dictionary(Of String, cUT)")
    s.AppendLine("'** ToolBase")
    ' The first pass writes every tool that is not a popup menu. Popup menus are written in a
    ' second pass, so in the output they follow all the plain tools.
    Dim te As Infragistics.Win.UltraWinToolbars.ToolEnumerator = UTbsMng.Tools.GetEnumerator
    Do While te.MoveNext
      Dim t As Infragistics.Win.UltraWinToolbars.ToolBase = te.Current
      If TypeOf t Is Infragistics.Win.UltraWinToolbars.ButtonTool Then
        ' The shortcut is written with its full enum type name, so Shortcut.None stays the zero
        ' value. Generated definitions always have UExist False and no child list.
        s.AppendLine("dUT.Add(""" & t.Key & """, New cUT(enumToolType.ButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle." & t.SharedProps.DisplayStyle.ToString & ", System.Windows.Forms.Shortcut." & t.SharedProps.Shortcut.ToString & ", False, Nothing))")
      ElseIf TypeOf t Is Infragistics.Win.UltraWinToolbars.StateButtonTool Then
        s.AppendLine("dUT.Add(""" & t.Key & """, New cUT(enumToolType.StateButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle." & t.SharedProps.DisplayStyle.ToString & ", System.Windows.Forms.Shortcut." & t.SharedProps.Shortcut.ToString & ", False, Nothing))")
      ElseIf TypeOf t Is Infragistics.Win.UltraWinToolbars.PopupMenuTool Then

      ElseIf TypeOf t Is Infragistics.Win.UltraWinToolbars.MdiWindowListTool Then
        s.AppendLine("dUT.Add(""" & t.Key & """, New cUT(enumToolType.MdiWindowListTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle." & t.SharedProps.DisplayStyle.ToString & ", System.Windows.Forms.Shortcut." & t.SharedProps.Shortcut.ToString & ", False, Nothing))")
      ElseIf TypeOf t Is Infragistics.Win.UltraWinToolbars.TextBoxTool Then
        s.AppendLine("dUT.Add(""" & t.Key & """, New cUT(enumToolType.TextBoxTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle." & t.SharedProps.DisplayStyle.ToString & ", System.Windows.Forms.Shortcut." & t.SharedProps.Shortcut.ToString & ", False, Nothing))")
      Else
        ' A tool of any other type is written with the name XXX in place of a tool type.
        s.AppendLine("dUT.Add(""" & t.Key & """, New cUT(enumToolType.XXX, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle." & t.SharedProps.DisplayStyle.ToString & ", System.Windows.Forms.Shortcut." & t.SharedProps.Shortcut.ToString & ", False, Nothing))")
      End If
    Loop

    s.AppendLine()
    s.AppendLine()
    s.AppendLine("'** PopupMenuTool")
    te = UTbsMng.Tools.GetEnumerator
    Do While te.MoveNext
      Dim t As Infragistics.Win.UltraWinToolbars.ToolBase = te.Current
      If TypeOf t Is Infragistics.Win.UltraWinToolbars.PopupMenuTool Then
        Dim pmt As Infragistics.Win.UltraWinToolbars.PopupMenuTool = t
        If pmt.Tools.Count = 0 Then
          s.AppendLine("dUT.Add(""" & t.Key & """, New cUT(enumToolType.PopupMenuTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle." & t.SharedProps.DisplayStyle.ToString & ", System.Windows.Forms.Shortcut." & t.SharedProps.Shortcut.ToString & ", False, Nothing))")
        Else
          ' A menu with children ends its line with a continuation and opens an array initializer,
          ' and every child except the last gets a trailing comma. Example: children A and B give
          ' New cUTP("A", ...), _ then New cUTP("B", ...) _ then the closing })))
          s.AppendLine("dUT.Add(""" & t.Key & """, New cUT(enumToolType.PopupMenuTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle." & t.SharedProps.DisplayStyle.ToString & ", System.Windows.Forms.Shortcut." & t.SharedProps.Shortcut.ToString & ", False, _")
          s.AppendLine("New List(Of cUTP)(New cUTP() { _")
          For idx As Integer = 0 To pmt.Tools.Count - 1
            If idx < pmt.Tools.Count - 1 Then
              s.AppendLine("New cUTP(""" & pmt.Tools(idx).Key & """, Infragistics.Win.DefaultableBoolean." & pmt.Tools(idx).CustomizedIsFirstInGroup.ToString & "), _")
            Else
              s.AppendLine("New cUTP(""" & pmt.Tools(idx).Key & """, Infragistics.Win.DefaultableBoolean." & pmt.Tools(idx).CustomizedIsFirstInGroup.ToString & ") _")
            End If
          Next

          s.AppendLine("})))")
        End If
        pmt = Nothing
        s.AppendLine()
      End If
    Loop

    s.AppendLine()
    s.AppendLine("'*** Toolbar")
    s.AppendLine("Dim dUB As New Dictionary(Of String, cUB)")
    Dim tbe As Infragistics.Win.UltraWinToolbars.ToolbarsCollection.ToolbarEnumerator = UTbsMng.Toolbars.GetEnumerator
    Do While tbe.MoveNext
      Dim tb As Infragistics.Win.UltraWinToolbars.UltraToolbar = tbe.Current
      If tb.Tools.Count = 0 Then
        ' Both Boolean arguments are written as False whatever the toolbar's own IsMainMenuBar is,
        ' and the docked column and row are written as plain integers.
        s.AppendLine("dUB.Add(""" & tb.Key & """, New cUB(Infragistics.Win.UltraWinToolbars.DockedPosition." & tb.DockedPosition.ToString & ", " & tb.DockedColumn & ", " & tb.DockedRow & ", False, False, Nothing))")
      Else
        s.AppendLine("dUB.Add(""" & tb.Key & """, New cUB(Infragistics.Win.UltraWinToolbars.DockedPosition." & tb.DockedPosition.ToString & ", " & tb.DockedColumn & ", " & tb.DockedRow & ", False, False, _")
        s.AppendLine("New List(Of cUTP)(New cUTP() { _")
        For idx As Integer = 0 To tb.Tools.Count - 1
          If idx < tb.Tools.Count - 1 Then
            s.AppendLine("New cUTP(""" & tb.Tools(idx).Key & """, Infragistics.Win.DefaultableBoolean." & tb.Tools(idx).CustomizedIsFirstInGroup.ToString & "), _")
          Else
            s.AppendLine("New cUTP(""" & tb.Tools(idx).Key & """, Infragistics.Win.DefaultableBoolean." & tb.Tools(idx).CustomizedIsFirstInGroup.ToString & ") _")
          End If
        Next
        s.AppendLine("})))")
      End If
      s.AppendLine()
    Loop

    s.AppendLine()
    s.AppendLine()
    ' The generated tail expects to be pasted into a form that has an UltraToolbarsManager1
    ' member, and it names the layout file from the form name and that member name.
    s.AppendLine("Dim layFile As String = EvteVik.EvteVik.PathCombine(clsGlobal.ComDocsAppUserDir, String.Format(""{0}_{1}.xml"", Me.Name, ""UltraToolbarsManager1""))")
    s.AppendLine("clsUTbsMng.Init(Me.UltraToolbarsManager1, dUT, dUB, layFile)")

    ' The source is placed on the clipboard rather than returned; this Windows Forms call needs an
    ' STA thread.
    System.Windows.Forms.Clipboard.SetText(s.ToString)
  End Sub
End Class

''' <summary>
''' A child entry of a popup menu or toolbar: the key of a tool defined in dUT and its
''' first-in-group setting.
''' </summary>
Public Class cUTP
  Public UKey As String
  Public UIsFirstInGroup As Infragistics.Win.DefaultableBoolean

  Public Sub New(ByVal vKey As String, ByVal vIsFirstInGroup As Infragistics.Win.DefaultableBoolean)
    UKey = vKey
    UIsFirstInGroup = vIsFirstInGroup
  End Sub
End Class

''' <summary>
''' A tool definition. Init sets UExist when the layout already holds the tool, and it reads UTools
''' only for popup menus.
''' </summary>
Public Class cUT
  Public UToolType As enumToolType
  Public UDisplayStyle As Infragistics.Win.UltraWinToolbars.ToolDisplayStyle
  Public UShortcut As System.Windows.Forms.Shortcut
  Public UExist As Boolean
  Public UTools As List(Of cUTP)

  Public Sub New(ByVal vToolType As enumToolType, ByVal vDisplayStyle As Infragistics.Win.UltraWinToolbars.ToolDisplayStyle, ByVal vShortcut As System.Windows.Forms.Shortcut, ByVal vExist As Boolean, ByVal vTools As List(Of cUTP))
    UToolType = vToolType
    UDisplayStyle = vDisplayStyle
    UShortcut = vShortcut
    UExist = vExist
    UTools = vTools
  End Sub
End Class

''' <summary>
''' A toolbar definition; the docking values and the main menu flag take effect only when Init
''' creates the toolbar.
''' </summary>
Public Class cUB
  Public UDockedPosition As Infragistics.Win.UltraWinToolbars.DockedPosition
  Public UDockedColumn As Integer
  Public UDockedRow As Integer
  Public UExist As Boolean
  Public UIsMainMenuBar As Boolean
  Public UTools As List(Of cUTP)

  Public Sub New(ByVal vDockedPosition As Infragistics.Win.UltraWinToolbars.DockedPosition, ByVal vDockedColumn As Integer, ByVal vDockedRow As Integer, ByVal vExist As Boolean, ByVal vIsMainMenuBar As Boolean, ByVal vTools As List(Of cUTP))
    UDockedPosition = vDockedPosition
    UDockedColumn = vDockedColumn
    UDockedRow = vDockedRow
    UExist = vExist
    UIsMainMenuBar = vIsMainMenuBar
    UTools = vTools
  End Sub
End Class
