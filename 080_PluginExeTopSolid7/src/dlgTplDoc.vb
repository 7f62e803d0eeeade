' Shows part document templates (Typ 11, extension .TopPrt) from a caller-supplied DataTable as a
' folder tree and returns the chosen document in pDoc. The caller sets pDt, and optionally pPrj,
' before showing the dialog. Load builds the tree and reselects the node stored at the last close,
' and FormClosing stores it again. Only nodes carrying a Tag can be returned. OK and double-click
' both go through ReturnValue, which closes with DialogResult.OK.
Imports TopSolid.Kernel.Automating
Imports GalsaRen
Imports SettingsIface

Imports EvteVik
Imports JalleLia

Imports Infragistics.Win
Imports Infragistics.Win.UltraWinTree


Public Class dlgTplDoc


  ''' <summary>
  ''' Input table, read by FillTree. It needs the columns Typ, TplNam, DocExt, Prj, PrjNam, Doc,
  ''' DocNam and Key.
  ''' </summary>
  Public pDt As DataTable = Nothing
  ''' <summary>
  ''' Project filter for project-template rows. Nothing matches rows whose Prj is an empty string.
  ''' </summary>
  Public pPrj As String = Nothing
  ''' <summary>
  ''' Output: the Tag of the chosen node. It is an empty string for the blank template.
  ''' </summary>
  Public pDoc As String = Nothing


  Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
    Try

      ' If no tagged node is active, ReturnValue does nothing and the dialog stays open.
      ReturnValue()

    Catch ex As Exception
    End Try
  End Sub


  Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
    Try

      Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
      Me.Close()

    Catch ex As Exception
    End Try
  End Sub


  Private Sub dlgTplDoc_Load(sender As Object, e As EventArgs) Handles MyBase.Load
    Try

      Me.Icon = RmI.GetIcon("dlgTplDoc")
      Me.Text = RmI.GetString(Me.Name & "_Text", "Neues Dokument (Bauteil)")

      Me.OK_Button.Image = RmI.GetImage("Button_Accept", Size16)
      Me.Cancel_Button.Image = RmI.GetImage("Button_Cancel", Size16)


      clsFrm.LayoutLoadSize(Me)
      clsFrm.CursorPosition(Me)


      With UltraTree1
        .FullRowSelect = True
        .SelectionBehavior = SelectionBehavior.FullRow
        .AllowDrop = True
        .AllowAutoDragScrolling = True
        .HideSelection = False

        .Override.SelectionType = Infragistics.Win.UltraWinTree.SelectType.Single
      End With

      ' OK stays disabled until AfterActivate sees a tagged node.
      OK_Button.Enabled = False

      FillTree()

      ' Stored keys are the path keys built by FillTree. A key that no longer exists in the tree
      ' is ignored.
      Dim mActiveNodeName As String = CStr(StU(Me.Name & ".UltraTree1.ActiveNode", ""))
      If mActiveNodeName.Length > 0 Then
        Dim mNode As UltraTreeNode = UltraTree1.GetNodeByKey(mActiveNodeName)
        If mNode IsNot Nothing Then
          mNode.Selected = True
          UltraTree1.ActiveNode = mNode
        End If
      End If

    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub


  Private Sub dlgTplDoc_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
    Try

      clsFrm.LayoutSaveSize(Me)

      Dim mNode As UltraTreeNode = UltraTree1.ActiveNode
      If mNode IsNot Nothing Then
        If mNode.Tag IsNot Nothing Then
          ' Only tagged nodes are stored, so folder nodes are never restored as the active node.
          StU(Me.Name & ".UltraTree1.ActiveNode", Nothing) = mNode.Key
        End If
      End If

    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub


  Private Sub FillTree()
    Try

      UltraTree1.Nodes.Clear()

      ' The order of this list sets the order of the top-level groups, with project templates
      ' first.
      Dim mPrjTypVectors As New List(Of String)(New String() {"CompanyProjectTemplates", "UserProjectTemplates",
                                                                "CompanyDocumentTemplates", "UserDocumentTemplates"})

      Dim mNode As UltraTreeNode = Nothing
      Dim mRows() As DataRow = Nothing

      Dim mIsDocTpl As Boolean = False


      For Each mPrjTypVector As String In mPrjTypVectors

        If mPrjTypVector.EndsWith("DocumentTemplates") Then
          mIsDocTpl = True
        Else
          mIsDocTpl = False
        End If

        If mIsDocTpl Then
          ' Document-template rows are not filtered by project.
          mRows = pDt.Select(String.Format("Typ = {0} AND TplNam = '{1}' AND DocExt = '{2}'", 11, mPrjTypVector, ".TopPrt"))
        Else
          If pPrj Is Nothing Then
            mRows = pDt.Select(String.Format("Typ = {0} AND TplNam = '{1}' AND DocExt = '{2}' AND Prj = '{3}'", 11, mPrjTypVector, ".TopPrt", ""))
          Else
            ' Single quotes are doubled so the project name stays a valid DataTable filter
            ' literal.
            mRows = pDt.Select(String.Format("Typ = {0} AND TplNam = '{1}' AND DocExt = '{2}' AND Prj = '{3}'", 11, mPrjTypVector, ".TopPrt", pPrj.Replace("'", "''")))
          End If
        End If


        Dim mPrj As String = String.Empty
        Dim mPrjNam As String = String.Empty
        Dim mDoc As String = String.Empty
        Dim mDocNam As String = String.Empty
        Dim mKey As String = String.Empty

        ' First pass: create the folder chain for each row's path so that the second pass can
        ' attach documents to it.
        For Each mRow In mRows

          mPrj = CStr(mRow("Prj"))
          mPrjNam = CStr(mRow("PrjNam"))
          mKey = CStr(mRow("Key"))

          If mIsDocTpl = False Then
            ' Keeps only the part after the first "\PrjNam\". For example, "X\MyPrj\Parts\Sub"
            ' with PrjNam "MyPrj" becomes "Parts\Sub". If the separator is missing, index 1 throws
            ' and FillTree stops at its Catch.
            mKey = mKey.Split(New String() {"\" & mPrjNam & "\"}, 2, StringSplitOptions.None)(1)
          End If

          Dim mNodeKey As String() = mKey.Split("\"c)

          Dim mText As String = String.Empty

          mNode = Nothing

          ' Node keys are cumulative paths such as "Parts", then "Parts\Sub". This keeps equally
          ' named folders under different parents distinct.
          For Each mItem As String In mNodeKey

            If mText.Length = 0 Then
              mText = mItem

              If UltraTree1.Nodes.Exists(mText) Then
                mNode = UltraTree1.Nodes.Item(mText)
              Else
                If mIsDocTpl = False Then
                  ' For project templates the top node shows a localized label, while its key
                  ' stays the first path segment.
                  mItem = RmI.GetString("NodePrjTpl_Text", "Projektvorlagen")
                End If
                mNode = UltraTree1.Nodes.Add(mText, mItem)

                mNode.Override.NodeAppearance.Image = RmI.GetImage("TplDir", Size16)
              End If
            Else
              mText &= "\" & mItem

              If mNode.Nodes.Exists(mText) Then
                mNode = mNode.Nodes.Item(mText)
              Else
                mNode = mNode.Nodes.Add(mText, mItem)

                mNode.Override.NodeAppearance.Image = RmI.GetImage("TplDir", Size16)
              End If
            End If

          Next
        Next


        ' Second pass: every folder now exists, so GetNodeByKey(mKey) finds the parent for each
        ' document.
        For Each mRow In mRows

          mPrj = CStr(mRow("Prj"))
          mPrjNam = CStr(mRow("PrjNam"))
          mDoc = CStr(mRow("Doc"))
          mDocNam = CStr(mRow("DocNam"))
          mKey = CStr(mRow("Key"))

          If mIsDocTpl = False Then
            mKey = mKey.Split(New String() {"\" & mPrjNam & "\"}, 2, StringSplitOptions.None)(1)
          End If

          ' A second document with the same name in the same folder is skipped, so the first row
          ' wins.
          If UltraTree1.GetNodeByKey(mKey & "\" & mDocNam) IsNot Nothing Then Continue For
          mNode = UltraTree1.GetNodeByKey(mKey)

          mNode = mNode.Nodes.Add(mKey & "\" & mDocNam, mDocNam)
          ' A non-Nothing Tag is what makes a node returnable in AfterActivate and ReturnValue.
          mNode.Tag = mDoc

          mNode.Override.NodeAppearance.Image = RmI.GetImage("TplDoc", Size16)
        Next
      Next

      mNode = UltraTree1.Nodes.Add("BlankTemplate", RmI.GetString("NodeBlankTemplate_Text", "Leere Vorlage"))
      ' An empty string is still a non-Nothing Tag, so the blank template is selectable and yields
      ' "" in pDoc.
      mNode.Tag = ""
      mNode.Override.NodeAppearance.Image = RmI.GetImage("TplDoc", Size16)

      UltraTree1.ExpandAll()

    Catch ex As Exception
      MsgBox(ex.Message, MsgBoxStyle.Critical)
    End Try
  End Sub


  Private Sub UltraTree1_AfterActivate(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinTree.NodeEventArgs) Handles UltraTree1.AfterActivate
    Try

      ' A node without a Tag, or no node at all, disables OK.
      If e.TreeNode IsNot Nothing Then
        If e.TreeNode.Tag IsNot Nothing Then
          OK_Button.Enabled = True
        Else
          OK_Button.Enabled = False
        End If
      Else
        OK_Button.Enabled = False
      End If

    Catch ex As Exception
    End Try
  End Sub


  Private Sub UltraTree1_DoubleClick(sender As Object, e As EventArgs) Handles UltraTree1.DoubleClick
    ' Double-clicking a folder node changes nothing, because ReturnValue requires a Tag.
    ReturnValue()
  End Sub


  Private Sub ReturnValue()
    Try

      Dim mNode As UltraTreeNode = UltraTree1.ActiveNode
      If mNode IsNot Nothing Then
        If mNode.Tag IsNot Nothing Then

          pDoc = CStr(mNode.Tag)

          Me.DialogResult = Windows.Forms.DialogResult.OK
          Me.Close()
        End If
      End If

    Catch ex As Exception
      MsgBox(ex.Message, MsgBoxStyle.Critical)
    End Try
  End Sub

End Class
