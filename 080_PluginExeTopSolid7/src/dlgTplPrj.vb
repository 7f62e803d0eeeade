' Shows project templates in a tree and returns the chosen template's project value in pPrj, with
' DialogResult OK. The caller must set pDt before showing the form, and pPrjName only fills the
' caption. On load the form restores its size and position, calls FillTree, and re-activates the
' node that was active when it last closed. FillTree builds folder nodes from backslash-separated
' Key paths, hangs one leaf per project beneath them, and appends a blank-template entry. Only
' nodes carrying a Tag enable OK, and both OK and double-click finish through ReturnValue.
Imports TSE = TopSolid.Cad.Design.Automating
Imports TSDM = TopSolid.Cad.Drafting.Automating
Imports TSM = TopSolid.Kernel.Automating

Public Class dlgTplPrj

    ''' <summary>
    ''' Substituted into the {0} placeholder of the window title; it is not used anywhere else.
    ''' </summary>
    Public pPrjName As String = Nothing
    ''' <summary>
    ''' FillTree reads the columns Typ, TplNam, Prj, PrjNam and Key from this table.
    ''' </summary>
    Public pDt As DataTable = Nothing
    ''' <summary>
    ''' Output holding the chosen node's Tag, which is an empty string when the blank template is
    ''' picked.
    ''' </summary>
    Public pPrj As String = Nothing


    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Try
            Call ReturnValue()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Try
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Me.Close()
        Catch ex As Exception

        End Try
    End Sub


    Private Sub dlgTplPrj_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try

            Me.Icon = clsGlobal.RmI.GetIcon("dlgTplPrj")
            Me.Text = clsGlobal.RmI.GetString(Me.Name & "_Text", "Neues Projekt ({0})", {pPrjName})
            Me.OK_Button.Image = clsGlobal.RmI.GetImage("Button_Accept", clsGlobal.Size16)
            Me.Cancel_Button.Image = clsGlobal.RmI.GetImage("Button_Cancel", clsGlobal.Size16)

            clsFrm.LayoutLoadSize(Me)
            clsFrm.CursorPosition(Me)

            With UltraTree1
                .FullRowSelect = True
                .SelectionBehavior = Infragistics.Win.UltraWinTree.SelectionBehavior.Node
                .AllowDrop = True
                .AllowAutoDragScrolling = True

                .HideSelection = False
                .Override.SelectionType = Infragistics.Win.UltraWinTree.SelectType.Single

            End With

            ' Only AfterActivate enables OK, so activating a restored node further down turns it
            ' back on.
            Me.OK_Button.Enabled = False

            Dim pKeyTmp As String
            ' The tree must be filled before the stored key is looked up, or GetNodeByKey finds
            ' nothing.
            Call FillTree()
            ' Returns the key saved in FormClosing, or an empty string on first use, in which case
            ' nothing is restored.
            pKeyTmp = CStr(clsGlobal.StU(Me.Name & ".UltraTree1.ActiveNode", ""))
            If pKeyTmp.Length > 0 Then

                Dim pNode As Infragistics.Win.UltraWinTree.UltraTreeNode = UltraTree1.GetNodeByKey(pKeyTmp)
                If Not pNode Is Nothing Then

                    pNode.Selected = True
                    UltraTree1.ActiveNode = pNode

                End If

            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub dlgTplPrj_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Try

            clsFrm.LayoutSaveSize(Me)

            Dim pNode As Infragistics.Win.UltraWinTree.UltraTreeNode = UltraTree1.ActiveNode
            If Not pNode Is Nothing Then
                ' Folder nodes have no Tag, so only a selectable template or the blank entry is
                ' remembered.
                If Not pNode.Tag Is Nothing Then
                    clsGlobal.StU(Me.Name & ".UltraTree1.ActiveNode", Nothing) = pNode.Key
                End If
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub FillTree()
        Try

            UltraTree1.Nodes.Clear()


            ' Company templates are processed before user templates. Rows from both groups that
            ' share a Key path end up in the same folder nodes, because node keys are plain paths.
            Dim pTplNams As New List(Of String)(New String() {"CompanyProjectTemplates", "UserProjectTemplates"})

            Dim pNodeClass As Infragistics.Win.UltraWinTree.UltraTreeNode = Nothing
            For Each pTplNam As String In pTplNams

                ' Only rows with Typ 1 and the current group name are used.
                Dim pRows() As DataRow = pDt.Select(String.Format("Typ = {0} AND TplNam = '{1}'", 1, pTplNam))
                Dim pPrj As String = String.Empty
                Dim pPrjNam As String = String.Empty
                Dim pKey As String = String.Empty
                For Each pRow As DataRow In pRows

                    pPrj = pRow.Item("Prj")
                    pPrjNam = pRow.Item("PrjNam")
                    pKey = pRow.Item("Key")

                    ' Node keys are cumulative paths. For example, Key "A\B" first reuses or
                    ' creates the root node "A", then the child "A\B" under it, so the full Key
                    ' later names the deepest folder.
                    Dim pKeys() As String = pKey.Split("\"c)
                    Dim pKeyFinal As String = String.Empty
                    ' Resets so that each row's path walk starts again at the root collection.
                    pNodeClass = Nothing
                    For Each pKeySousDoc As String In pKeys
                        If pKeyFinal.Length = 0 Then
                            pKeyFinal = pKeySousDoc
                            If UltraTree1.Nodes.Exists(pKeyFinal) Then
                                pNodeClass = UltraTree1.Nodes(pKeyFinal)
                            Else
                                pNodeClass = UltraTree1.Nodes.Add(pKeyFinal, pKeySousDoc)
                                pNodeClass.Override.NodeAppearance.Image = clsGlobal.RmI.GetImage("TplDir", clsGlobal.Size16)
                            End If
                        Else
                            pKeyFinal = pKeyFinal & "\" & pKeySousDoc
                            If pNodeClass.Nodes.Exists(pKeyFinal) Then
                                pNodeClass = pNodeClass.Nodes(pKeyFinal)
                            Else
                                pNodeClass = pNodeClass.Nodes.Add(pKeyFinal, pKeySousDoc)
                                pNodeClass.Override.NodeAppearance.Image = clsGlobal.RmI.GetImage("TplDir", clsGlobal.Size16)
                            End If
                        End If
                    Next

                Next

                ' This second pass runs only after every folder for this group exists, so
                ' GetNodeByKey(pKey) can find the parent.
                For Each pRow As DataRow In pRows

                    pPrj = pRow.Item("Prj")
                    pPrjNam = pRow.Item("PrjNam")
                    pKey = pRow.Item("Key")

                    pNodeClass = UltraTree1.GetNodeByKey(pKey)
                    ' A leaf's key is its folder key plus "\" plus PrjNam. A repeated project name
                    ' under the same folder is added once, and the first row's Prj is kept.
                    If UltraTree1.GetNodeByKey(pKey & "\" & pPrjNam) Is Nothing Then
                        pNodeClass = pNodeClass.Nodes.Add(pKey & "\" & pPrjNam, pPrjNam)
                        pNodeClass.Tag = pPrj
                        pNodeClass.Override.NodeAppearance.Image = clsGlobal.RmI.GetImage("TplPrj", clsGlobal.Size16)
                    End If

                Next

            Next

            ' Added at the root after both groups. Its Tag is "" rather than Nothing, so it
            ' enables OK and returns an empty pPrj.
            pNodeClass = UltraTree1.Nodes.Add("BlankTemplate", clsGlobal.RmI.GetString("NodeBlankTemplate_Text", "Leere Vorlage"))
            pNodeClass.Tag = ""
            pNodeClass.Override.NodeAppearance.Image = clsGlobal.RmI.GetImage("TplPrj", clsGlobal.Size16)

            UltraTree1.ExpandAll()


        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub UltraTree1_AfterActivate(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinTree.NodeEventArgs) Handles UltraTree1.AfterActivate
        Try
            ' Folder nodes leave Tag as Nothing, so activating one disables OK.
            If Not e.TreeNode Is Nothing AndAlso Not e.TreeNode.Tag Is Nothing Then
                Me.OK_Button.Enabled = True
            Else
                Me.OK_Button.Enabled = False
            End If

        Catch ex As Exception

        End Try
    End Sub

    Private Sub UltraTree1_DoubleClick(sender As Object, e As EventArgs) Handles UltraTree1.DoubleClick
        ' Double-clicking a folder does nothing, because ReturnValue requires a Tag.
        Call ReturnValue()
    End Sub

    Private Sub ReturnValue()
        Try
            Dim pNode As Infragistics.Win.UltraWinTree.UltraTreeNode = UltraTree1.ActiveNode
            If Not pNode Is Nothing Then
                ' This Tag check is the same one that decides whether OK is enabled.
                If Not pNode.Tag Is Nothing Then
                    pPrj = CStr(pNode.Tag)
                    Me.DialogResult = Windows.Forms.DialogResult.OK
                    Me.Close()
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

End Class
