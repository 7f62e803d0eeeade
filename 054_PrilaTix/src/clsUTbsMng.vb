' Synchronises an Infragistics toolbars manager with dictionaries of tool and toolbar definitions,
' and can also write those dictionaries back out as Visual Basic source. Init can load a saved XML
' layout, sets UExist on each definition the layout already holds and drops unknown tools. It then
' creates only the missing tools and toolbars and fills in their child lists. Code walks a
' configured manager and puts the matching dUT/dUB statements and Init call on the clipboard, so
' its output has the shape Init takes as input. The UExist flags set during loading decide which
' children Init adds later.
Imports Infragistics.Win.UltraWinToolbars

Public Class clsUTbsMng
    ''' <summary>
    ''' Every key named in any UTools list must also be a key of dUT, because both child loops index
    ''' dUT directly and a missing key raises KeyNotFoundException.
    ''' </summary>
    Public Shared Sub Init(ByRef UTbsMng As Infragistics.Win.UltraWinToolbars.UltraToolbarsManager,
                           ByRef dUT As Dictionary(Of String, cUT),
                           ByRef dUB As Dictionary(Of String, cUB),
                           ByVal layFile As String)
        ' Without a layout file the manager only gets the global large-image setting here, and
        ' every tool and toolbar is then built from the dictionaries below.
        If Not IO.File.Exists(layFile) Then
            With UTbsMng
                .UseLargeImagesOnMenu = clsGlobal.UTbsUseLargeImagesOn
                .UseLargeImagesOnToolbar = clsGlobal.UTbsUseLargeImagesOn
            End With
        Else
            UTbsMng.LoadFromXml(layFile)

            ' Iterating backwards keeps Remove from shifting the indices of tools not yet visited;
            ' a forward loop would skip the tool that follows each removed one.
            For I As Integer = UTbsMng.Tools.Count - 1 To 0 Step -1
                Dim UT As ToolBase = UTbsMng.Tools(I)
                ' Keys starting with "Plugin" are kept from the layout even when dUT does not
                ' define them, and are marked only when dUT defines them.
                If dUT.ContainsKey(UT.Key) Then
                    dUT(UT.Key).UExist = True
                ElseIf Not UT.Key.StartsWith("Plugin") Then
                    UTbsMng.Tools.Remove(UT)
                End If
            Next

            ' Toolbars are only marked, never removed, so a toolbar from the layout that dUB does
            ' not define is kept, unlike tools.
            For I As Integer = UTbsMng.Toolbars.Count - 1 To 0 Step -1
                Dim UB As UltraToolbar = UTbsMng.Toolbars(I)
                If dUB.ContainsKey(UB.Key) Then dUB(UB.Key).UExist = True
            Next
        End If

        ' These run on both paths, so they override whatever image sizes and MDI merge setting a
        ' loaded layout carried.
        With UTbsMng
            .ImageSizeSmall = New System.Drawing.Size(16, 16)
            .ImageSizeLarge = New System.Drawing.Size(24, 24)
            .MdiMergeable = False
        End With

        For Each KVP As KeyValuePair(Of String, cUT) In dUT
            ' Only definitions not found in the layout are created, so loaded tools keep the
            ' layout's display style and shortcut. A tool created here keeps UExist False, which
            ' the child loops treat as new in this run.
            If Not KVP.Value.UExist Then
                Dim UT As ToolBase = Nothing
                If KVP.Value.UToolType = enumToolType.ButtonTool Then
                    UT = New ButtonTool(KVP.Key)
                ElseIf KVP.Value.UToolType = enumToolType.StateButtonTool Then
                    UT = New StateButtonTool(KVP.Key)
                ElseIf KVP.Value.UToolType = enumToolType.PopupMenuTool Then
                    UT = New PopupMenuTool(KVP.Key)
                ElseIf KVP.Value.UToolType = enumToolType.MdiWindowListTool Then
                    UT = New MdiWindowListTool(KVP.Key)
                ElseIf KVP.Value.UToolType = enumToolType.TextBoxTool Then
                    UT = New TextBoxTool(KVP.Key)
                End If

                With UT
                    .SharedProps.DisplayStyle = KVP.Value.UDisplayStyle
                    .SharedProps.Shortcut = KVP.Value.UShortcut
                End With

                UTbsMng.Tools.Add(UT)
            End If

            ' Looking the popup up by key finds it whether it was just created or came from the
            ' layout.
            If KVP.Value.UToolType = enumToolType.PopupMenuTool AndAlso KVP.Value.UTools IsNot Nothing Then
                Dim PMT As PopupMenuTool = UTbsMng.Tools(KVP.Key)

                For Each UTP As cUTP In KVP.Value.UTools
                    ' A child is added when the child is new in this run or the menu itself is
                    ' new; if both came from the layout, the layout's placement is kept. For
                    ' example, a loaded menu "File" with a loaded child "Open" and a new child
                    ' "Export" gets only "Export" added.
                    If (Not dUT(UTP.UKey).UExist Or Not KVP.Value.UExist) Then
                        PMT.Tools.AddTool(UTP.UKey).CustomizedIsFirstInGroup = UTP.UIsFirstInGroup
                    End If
                Next
            End If
        Next

        For Each KVP As KeyValuePair(Of String, cUB) In dUB
            ' Newly added toolbars take their dock position, column and row from the definition;
            ' loaded toolbars keep the layout's placement.
            If Not KVP.Value.UExist Then
                Dim UB As Infragistics.Win.UltraWinToolbars.UltraToolbar = UTbsMng.Toolbars.AddToolbar(KVP.Key)
                With UB
                    .DockedPosition = KVP.Value.UDockedPosition
                    .DockedColumn = KVP.Value.UDockedColumn
                    .DockedRow = KVP.Value.UDockedRow
                    If KVP.Value.UIsMainMenuBar Then
                        .IsMainMenuBar = KVP.Value.UIsMainMenuBar
                    End If
                End With
            End If

            ' The same child rule as for popup menus applies: a tool is added only when it or the
            ' toolbar is new in this run.
            If KVP.Value.UTools IsNot Nothing Then
                Dim UB As Infragistics.Win.UltraWinToolbars.UltraToolbar = UTbsMng.Toolbars(KVP.Key)

                For Each UTP As cUTP In KVP.Value.UTools
                    If (Not dUT(UTP.UKey).UExist Or Not KVP.Value.UExist) Then
                        UB.Tools.AddTool(UTP.UKey).CustomizedIsFirstInGroup = UTP.UIsFirstInGroup
                    End If
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Reads the manager's current tools and toolbars and writes Visual Basic statements that
    ''' rebuild dUT and dUB, followed by the layFile and Init lines, then places the text on the
    ''' clipboard.
    ''' </summary>
    Public Shared Sub Code(ByRef UTbsMng As Infragistics.Win.UltraWinToolbars.UltraToolbarsManager)
        Dim vText As New Text.StringBuilder

        vText.AppendLine("Dim dUT As New Dictionary(Of String, cUT)")


        vText.AppendLine("'** ToolBase")
        ' Popup menus fall into the empty branch here and are written in the second pass, so in
        ' the generated listing the plain tools come before the menus that list them.
        For Each UT As ToolBase In UTbsMng.Tools
            If TypeOf UT Is ButtonTool Then
                vText.AppendLine("dUT.Add(""" & UT.Key & """, New cUT(enumToolType.ButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle." & UT.SharedProps.DisplayStyle.ToString & ", Shortcut." & UT.SharedProps.Shortcut.ToString & ", False, Nothing))")
            ElseIf TypeOf UT Is StateButtonTool Then
                vText.AppendLine("dUT.Add(""" & UT.Key & """, New cUT(enumToolType.StateButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle." & UT.SharedProps.DisplayStyle.ToString & ", Shortcut." & UT.SharedProps.Shortcut.ToString & ", False, Nothing))")
            ElseIf TypeOf UT Is PopupMenuTool Then
            ElseIf TypeOf UT Is MdiWindowListTool Then
                vText.AppendLine("dUT.Add(""" & UT.Key & """, New cUT(enumToolType.MdiWindowListTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle." & UT.SharedProps.DisplayStyle.ToString & ", Shortcut." & UT.SharedProps.Shortcut.ToString & ", False, Nothing))")
            ElseIf TypeOf UT Is TextBoxTool Then
                vText.AppendLine("dUT.Add(""" & UT.Key & """, New cUT(enumToolType.TextBoxTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle." & UT.SharedProps.DisplayStyle.ToString & ", Shortcut." & UT.SharedProps.Shortcut.ToString & ", False, Nothing))")
            Else
                ' Tool types outside the four handled ones are written with enumToolType.XXX in
                ' the output.
                vText.AppendLine("dUT.Add(""" & UT.Key & """, New cUT(enumToolType.XXX, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle." & UT.SharedProps.DisplayStyle.ToString & ", Shortcut." & UT.SharedProps.Shortcut.ToString & ", False, Nothing))")
            End If
        Next
        vText.AppendLine()
        vText.AppendLine()

        vText.AppendLine("'** PopupMenuTool")
        For Each UT As ToolBase In UTbsMng.Tools
            If TypeOf UT Is PopupMenuTool Then
                Dim PMT As PopupMenuTool = UT
                ' An empty popup gets Nothing as its child list, like a plain tool.
                If PMT.Tools.Count = 0 Then
                    vText.AppendLine("dUT.Add(""" & UT.Key & """, New cUT(enumToolType.PopupMenuTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle." & UT.SharedProps.DisplayStyle.ToString & ", Shortcut." & UT.SharedProps.Shortcut.ToString & ", False, Nothing))")
                Else
                    vText.AppendLine("dUT.Add(""" & UT.Key & """, New cUT(enumToolType.PopupMenuTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle." & UT.SharedProps.DisplayStyle.ToString & ", Shortcut." & UT.SharedProps.Shortcut.ToString & ", False, _")
                    vText.AppendLine("New List(Of cUTP)(New cUTP() { _")
                    For I As Integer = 0 To PMT.Tools.Count - 1
                        ' Each element but the last ends in ", _". The last ends in " _", and
                        ' "})))" then closes the array, the List constructor, the cUT constructor
                        ' and dUT.Add. With children A and B, the output is a line for A ending
                        ' "), _", a line for B ending ") _", then "})))".
                        If I < PMT.Tools.Count - 1 Then
                            vText.AppendLine("New cUTP(""" & PMT.Tools(I).Key & """, Infragistics.Win.DefaultableBoolean." & PMT.Tools(I).CustomizedIsFirstInGroup.ToString & "), _")
                        Else
                            vText.AppendLine("New cUTP(""" & PMT.Tools(I).Key & """, Infragistics.Win.DefaultableBoolean." & PMT.Tools(I).CustomizedIsFirstInGroup.ToString & ") _")
                        End If
                    Next
                    vText.AppendLine("})))")
                End If
                vText.AppendLine()
            End If
        Next
        vText.AppendLine()


        vText.AppendLine("'*** Toolbar")
        vText.AppendLine("Dim dUB As New Dictionary(Of String, cUB)")
        For Each UB As UltraToolbar In UTbsMng.Toolbars
            ' Each toolbar is written with its dock position name, its column and row numbers, and
            ' IsMainMenuBar as True or False.
            If UB.Tools.Count = 0 Then
                vText.AppendLine("dUB.Add(""" & UB.Key & """, New cUB(Infragistics.Win.UltraWinToolbars.DockedPosition." & UB.DockedPosition.ToString & ", " & UB.DockedColumn & ", " & UB.DockedRow & ", False, " & UB.IsMainMenuBar.ToString & ", Nothing))")
            Else
                vText.AppendLine("dUB.Add(""" & UB.Key & """, New cUB(Infragistics.Win.UltraWinToolbars.DockedPosition." & UB.DockedPosition.ToString & ", " & UB.DockedColumn & ", " & UB.DockedRow & ", False, " & UB.IsMainMenuBar.ToString & ", _")
                vText.AppendLine("New List(Of cUTP)(New cUTP() { _")
                For I As Integer = 0 To UB.Tools.Count - 1
                    If I < UB.Tools.Count - 1 Then
                        vText.AppendLine("New cUTP(""" & UB.Tools(I).Key & """, Infragistics.Win.DefaultableBoolean." & UB.Tools(I).CustomizedIsFirstInGroup.ToString & "), _")
                    Else
                        vText.AppendLine("New cUTP(""" & UB.Tools(I).Key & """, Infragistics.Win.DefaultableBoolean." & UB.Tools(I).CustomizedIsFirstInGroup.ToString & ") _")
                    End If
                Next
                vText.AppendLine("})))")
            End If
            vText.AppendLine()
        Next
        vText.AppendLine()
        vText.AppendLine()
        ' The emitted lines use Me, so the snippet fits a form that owns UltraToolbarsManager1.
        ' For a form named frmMain, the layout file is frmMain_UltraToolbarsManager1.xml.
        vText.AppendLine("Dim layFile As String = EvteVik.EvteVik.PathCombine(clsGlobal.ComDocsAppUserDir, String.Format(""{0}_{1}.xml"", Me.Name, ""UltraToolbarsManager1""))")
        vText.AppendLine("clsUTbsMng.Init(Me.UltraToolbarsManager1, dUT, dUB, layFile)")

        ' Clipboard.SetText needs an STA thread, which is what a normal WinForms UI thread is.
        Clipboard.SetText(vText.ToString)
    End Sub

End Class
