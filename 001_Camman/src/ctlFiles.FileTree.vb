' Builds and styles the file tree and file list of this control from file and directory paths, and
' handles double-clicks on them. TreeViewNodeAddDir and TreeViewNodeAddFile split a path into its
' root and segments and walk down the tree one level per segment. They reuse or create a node
' keyed by the accumulated path, then set its Tag and mode cell to an EnumNodeMode value, a sort
' cell, and an icon from the shared _dicBmp cache. ListViewItemAdd adds one list item per file
' key, with the same icon cache and tags, and DirHasFileSub later walks a subtree to mark
' directories by whether they hold files. FileFilterRun requeries _CamFiles and then calls
' DataLoad.
Imports MelneNor
Imports EvteVik
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinTree
Imports Infragistics.Win
Imports System.IO
Imports JalleLia
Imports VirtualFileDataObject
Imports Infragistics.Win.UltraWinListView
Imports Infragistics

Partial Public Class ctlFiles
  Inherits System.Windows.Forms.UserControl

#Region "Members"

#End Region ' Members

#Region "FileTreeView"


  ''' <summary>
  ''' Recursively reports whether any child of n1, or any descendant under a child, is tagged as a
  ''' zip entry or draggable file, and styles each child along the way. A child that holds files
  ''' becomes non-italic with the files-exist back color; a child without files becomes italic with
  ''' the no-files back color. n1 itself is not styled, so the caller styles the top node. Example:
  ''' A holds directory B, which holds file f tagged enmFileDrag; the nested call on B returns True,
  ''' B turns non-italic, and the call on A returns True.
  ''' </summary>
  Private Function DirHasFileSub(ByRef n1 As UltraTreeNode) As Object
    Dim bRet As Boolean = False
    Dim en As NodeEnumerator = n1.Nodes.GetEnumerator
    Do While en.MoveNext
      Dim n2 As UltraTreeNode
      n2 = en.Current
      ' Nodes with no Tag are neither counted nor styled.
      If Not CType(n2, Infragistics.Shared.SubObjectBase).Tag Is Nothing Then
        Select Case CType(CType(n2, Infragistics.Shared.SubObjectBase).Tag, EnumNodeMode)
          Case EnumNodeMode.enmZipFileEntry, EnumNodeMode.enmFileDrag
            bRet = True
          Case Else
            ' A non-file node with no children counts as holding no files.
            If n2.HasNodes Then
              ' The recursive call styles B's own children before B itself is styled here.
              If DirHasFileSub(n2) Then
                n2.Override.NodeAppearance.FontData.Italic = DefaultableBoolean.False
                ' Color.Empty means no color is configured, so the node falls back to its default
                ' back color.
                If _FileSearchBackColorFilesExist = Color.Empty Then
                  n2.Override.NodeAppearance.ResetBackColor()
                Else
                  n2.Override.NodeAppearance.BackColor = _FileSearchBackColorFilesExist
                End If

                bRet = True
              Else
                n2.Override.NodeAppearance.FontData.Italic = DefaultableBoolean.True
                If _FileSearchBackColorNoFilesExist = Color.Empty Then
                  n2.Override.NodeAppearance.ResetBackColor()
                Else
                  n2.Override.NodeAppearance.BackColor = _FileSearchBackColorNoFilesExist
                End If
              End If
            Else
              n2.Override.NodeAppearance.FontData.Italic = DefaultableBoolean.True
              If _FileSearchBackColorNoFilesExist = Color.Empty Then
                n2.Override.NodeAppearance.ResetBackColor()
              Else
                n2.Override.NodeAppearance.BackColor = _FileSearchBackColorNoFilesExist
              End If
            End If
        End Select
      End If
    Loop
    ' Once bRet is True it stays True, but the loop still runs to the end so that every sibling
    ' gets styled.
    Return bRet
  End Function

  ''' <summary>
  ''' Node keys are full paths, as built by the TreeViewNodeAdd methods. This collapses everything
  ''' below the node, then expands the node and each ancestor up to the top. Only the path to the
  ''' node stays open. An unknown key does nothing.
  ''' </summary>
  Private Sub ExpandToDir(ByVal strKey As String)
    Dim n As UltraTreeNode = Nothing
    n = UltraTree1.GetNodeByKey(strKey)
    If Not n Is Nothing Then
      n.CollapseAll()
      While Not n Is Nothing
        n.Expanded = True
        n = n.Parent
      End While
    End If
  End Sub


  ' Sub-item indexes in the order of the SubItemColumns made in ctlFiles.vb.
  Private Const SubItemIndexFilePath As Integer = 0, SubItemIndexFileExt As Integer = 1, SubItemIndexFileType As Integer = 2, SubItemIndexFileName As Integer = 3, SubItemIndexMax As Integer = 3

  ''' <summary>
  ''' Adds one list item for a file unless it is Thumbs.db and showing those is off. The key comes
  ''' from ListViewKeyFromFile, and a key already in the list is skipped, so adding the same file
  ''' twice is harmless. Icons are cached in _dicBmp per extension, and that cache is shared with
  ''' the tree methods.
  ''' </summary>
  Private Sub ListViewItemAdd(ByRef objCamFile As CamFile)
    Try
      ' Lowercasing both sides makes the Thumbs.db test case-insensitive.
      If _FileSearchThumbsBbShow OrElse objCamFile.Filename.ToLower <> "Thumbs.db".ToLower Then
        Dim strKey As String = ListViewKeyFromFile(objCamFile.FullName)

        With UltraListView1
          If .Items.Exists(strKey) Then
          Else
            ' VB array bounds are inclusive, so SubItemIndexMax = 3 gives four sub-items, one for
            ' each index constant.
            Dim usvia(SubItemIndexMax) As Infragistics.Win.UltraWinListView.UltraListViewSubItem
            Dim i As Integer
            For i = 0 To usvia.Length - 1
              usvia(i) = New Infragistics.Win.UltraWinListView.UltraListViewSubItem
            Next

            With objCamFile
              usvia(SubItemIndexFilePath).Value = .DirectoryName
              usvia(SubItemIndexFileExt).Value = .Extension
              usvia(SubItemIndexFileType).Value = .FileType.ToString
              usvia(SubItemIndexFileName).Value = .FullName
            End With

            ' The visible text is the bare file name; path, extension, type and full name go into
            ' the sub-item columns.
            Dim objItem As New UltraListViewItem(objCamFile.Filename, usvia)
            objItem.Key = strKey

            ' An invalid path gets the FileError image and the enmError tag instead of a file
            ' mode.
            If EvteVik.EvteVik.IsPathValid(objCamFile.FullName) Then
              'Icon

              If Not _dicBmp.ContainsKey(objCamFile.Extension) Then
                ' Files without an extension all share the empty-string key. The icon for that key
                ' is taken from the full path of the first such file, and every later
                ' extension-less file, in the list or the tree, reuses it.
                If objCamFile.Extension.Length = 0 Then
                  _dicBmp.Add(objCamFile.Extension, MyIcon.GetSmallIcon(objCamFile.FullName).ToBitmap)
                Else
                  _dicBmp.Add(objCamFile.Extension, MyIcon.GetSmallIcon(objCamFile.Extension).ToBitmap)
                End If
              End If
              objItem.Appearance.Image = _dicBmp(objCamFile.Extension)
              ' A zip archive is shown navy and tagged as a draggable file; an entry inside a zip
              ' is shown steel blue and tagged enmZipFileEntry.
              If objCamFile.IsZipFile Then
                objItem.Appearance.ForeColor = Color.Navy
                DirectCast(objItem, Infragistics.Shared.SubObjectBase).Tag = EnumNodeMode.enmFileDrag
              ElseIf objCamFile.IsZipEntry Then
                objItem.Appearance.ForeColor = Color.SteelBlue
                DirectCast(objItem, Infragistics.Shared.SubObjectBase).Tag = EnumNodeMode.enmZipFileEntry
              Else
                DirectCast(objItem, Infragistics.Shared.SubObjectBase).Tag = EnumNodeMode.enmFileDrag
              End If
            Else
              'Error
              objItem.Appearance.Image = _dicBmp("FileError")
              DirectCast(objItem, Infragistics.Shared.SubObjectBase).Tag = EnumNodeMode.enmError
            End If
            .Items.Add(objItem)
          End If
        End With

      End If
    Catch ex As Exception
      ' A bare Throw rethrows the same exception with its stack intact.
      Throw
    End Try
  End Sub
  ''' <summary>
  ''' Makes sure a chain of nodes exists from the root down to strDir. An invalid path becomes a
  ''' single top-level node keyed by the raw string, with error sort, mode and image. For a valid
  ''' path, "C:\Data\Jobs" yields the keys "C:", "C:\Data" and "C:\Data\Jobs", each a child of the
  ''' one before. A UNC path "\\srv\share\dir" yields "\\srv\share" and then "\\srv\share\dir".
  ''' </summary>
  Private Sub TreeViewNodeAddDir(ByVal strDir As String)
    Dim n1 As UltraTreeNode = Nothing

    If Not EvteVik.EvteVik.IsPathValid(strDir) Then
      With UltraTree1
        If .Nodes.Exists(strDir) Then
          n1 = .Nodes(strDir)
        Else
          n1 = .Nodes.Add(strDir, strDir)
        End If
      End With 'UltraTree1
      'SortDummy
      n1.SetCellValue(_utncNodeSort, String.Format("{0:d}_{1}", EnumNodeSort.enmDirError, strDir))
      ' The Tag and the mode cell carry the same EnumNodeMode value, and both are updated together
      ' throughout.
      n1.SetCellValue(_utncNodeMode, String.Format("{0:d}", EnumNodeMode.enmError))

      DirectCast(n1, Infragistics.Shared.SubObjectBase).Tag = EnumNodeMode.enmError

      ' The reset clears gray text or other styling left from an earlier pass before the error
      ' image is set.
      n1.Override.ResetNodeAppearance()

      n1.Override.NodeAppearance.Image = _dicBmp("DirError")

    Else

      ' GetPathRoot returns "C:\" for a drive path; trimming the backslash makes the root key
      ' "C:", and the join below puts the separators back.
      Dim strRoot As String = System.IO.Path.GetPathRoot(strDir).TrimEnd("\"c)


      Dim lstStr As New List(Of String)

      lstStr.Add(strRoot)

      ' RemoveEmptyEntries drops the empty piece before the first separator and any doubled
      ' separators, leaving only real directory names.
      lstStr.AddRange(strDir.Substring(strRoot.Length).Split({IO.Path.DirectorySeparatorChar}, StringSplitOptions.RemoveEmptyEntries))

      Dim strKeyOld As String = String.Empty
      Dim strKeyCurrent As String = String.Empty

      Dim bNodeParentExists As Boolean = False
      Dim bNodeCurrentPathExists As Boolean = False
      Dim bNodeCurrentIsShareFile As Boolean = False

      ' n1 moves down one level per pass, so each later pass looks up its child under the node
      ' from the previous pass.
      For i As Integer = 0 To lstStr.Count - 1
        strKeyCurrent = lstStr(i)

        If i = 0 Then
          strKeyOld = strKeyCurrent
          'Root
          With UltraTree1
            If .Nodes.Exists(strKeyOld) Then
              n1 = .Nodes(strKeyOld)
            Else
              n1 = .Nodes.Add(strKeyOld, strKeyCurrent)
            End If
          End With 'UltraTree1


          ' The root is checked on disk once. When the root is missing, strDir is not checked at
          ' all, and every deeper node ends up gray with DirMissing.
          bNodeParentExists = EvteVik.EvteVik.DirectoryExists(strKeyOld)
          ' When the whole target exists, every intermediate node is treated as existing without a
          ' further disk check.
          If bNodeParentExists Then bNodeCurrentPathExists = EvteVik.EvteVik.DirectoryExists(strDir)

          ' The sort value puts the enum's numeric value before the name ("{0:d}_name"), so
          ' sorting on this cell groups nodes by kind before name.
          n1.SetCellValue(_utncNodeSort, String.Format("{0:d}_{1}", EnumNodeSort.enmDir, strKeyCurrent))
          n1.SetCellValue(_utncNodeMode, String.Format("{0:d}", EnumNodeMode.enmError))

          ' A locked directory gets enmDir; any other gets enmDirDrop.
          If DirLocked(n1.Key) Then
            DirectCast(n1, Infragistics.Shared.SubObjectBase).Tag = EnumNodeMode.enmDir
            n1.SetCellValue(_utncNodeMode, String.Format("{0:d}", EnumNodeMode.enmDir))
          Else
            DirectCast(n1, Infragistics.Shared.SubObjectBase).Tag = EnumNodeMode.enmDirDrop
            n1.SetCellValue(_utncNodeMode, String.Format("{0:d}", EnumNodeMode.enmDirDrop))
          End If

          ' A root that exists gets its own shell icon, cached under the root key. A missing UNC
          ' root (starting with "\\") gets DriveMissing, and any other missing root gets
          ' RootMissing, in gray.
          If bNodeParentExists Then
            If Not _dicBmp.ContainsKey(strKeyOld) Then _
            _dicBmp.Add(strKeyOld, MyIcon.GetSmallIcon(strKeyOld).ToBitmap)

            n1.Override.ResetNodeAppearance()
            n1.Override.NodeAppearance.Image = _dicBmp(strKeyOld)
          Else
            n1.Override.NodeAppearance.ForeColor = Color.Gray
            If strKeyOld.StartsWith("\\") Then
              n1.Override.NodeAppearance.Image = _dicBmp("DriveMissing")
            Else
              n1.Override.NodeAppearance.Image = _dicBmp("RootMissing")
            End If
          End If

        Else

          ' Trimming before the join avoids a doubled separator, so "C:" and "Data" become
          ' "C:\Data".
          strKeyOld = strKeyOld.TrimEnd(IO.Path.DirectorySeparatorChar) & IO.Path.DirectorySeparatorChar & strKeyCurrent
          If n1.Nodes.Exists(strKeyOld) Then
            n1 = n1.Nodes(strKeyOld)
          Else
            ' The sort value is written only when the node is created; nodes that already exist
            ' keep theirs.
            n1 = n1.Nodes.Add(strKeyOld, strKeyCurrent)
            n1.SetCellValue(_utncNodeSort, String.Format("{0:d}_{1}", EnumNodeSort.enmDir, strKeyCurrent))
          End If

          If bNodeCurrentPathExists Then
            bNodeCurrentIsShareFile = True
          ElseIf bNodeParentExists Then
            ' When the full path is missing but the root exists, each prefix is checked on disk.
            ' Example: if C:\Data exists and C:\Data\Jobs does not, Data shows normally and Jobs
            ' is gray.
            bNodeCurrentIsShareFile = System.IO.Directory.Exists(strKeyOld)
          End If

          If DirLocked(n1.Key) Then
            DirectCast(n1, Infragistics.Shared.SubObjectBase).Tag = EnumNodeMode.enmDir
            n1.SetCellValue(_utncNodeMode, String.Format("{0:d}", EnumNodeMode.enmDir))
          Else
            DirectCast(n1, Infragistics.Shared.SubObjectBase).Tag = EnumNodeMode.enmDirDrop
            n1.SetCellValue(_utncNodeMode, String.Format("{0:d}", EnumNodeMode.enmDirDrop))
          End If

          If bNodeCurrentIsShareFile Then
            ' Resetting the appearance removes gray text left from a pass when the directory was
            ' missing.
            n1.Override.ResetNodeAppearance()
            n1.Override.NodeAppearance.Image = _dicBmp("Dir")
          Else
            n1.Override.NodeAppearance.ForeColor = Color.Gray
            n1.Override.NodeAppearance.Image = _dicBmp("DirMissing")
          End If
        End If


      Next 'For i As Integer = 0 To lstStr.Count - 1

    End If

  End Sub


  ''' <summary>
  ''' Returns the shell icon for path, or a blank 16x16 bitmap if the icon lookup throws, with a red
  ''' X drawn over its lower-right quarter. Each diagonal of the X is drawn three times, offset by
  ''' one pixel, to make it thicker.
  ''' </summary>
  Private Function GetMissingBitmap(ByVal path As String) As System.Drawing.Bitmap
    Dim bmp As System.Drawing.Bitmap = Nothing
    Try
      bmp = MyIcon.GetSmallIcon(path).ToBitmap
    Catch ex As Exception
      ' Die Datei existiert nicht mehr, dann gebe ein kleine Bmp zurück
      bmp = New System.Drawing.Bitmap(16, 16)
    End Try

    Using Gx As Graphics = Graphics.FromImage(bmp)

      Dim bmpPen As New Pen(System.Drawing.ColorTranslator.FromOle(RGB(218, 8, 8)), 1.0F)
      Gx.DrawLine(bmpPen, 8, 8, 14, 14)
      Gx.DrawLine(bmpPen, 8, 7, 15, 14)
      Gx.DrawLine(bmpPen, 9, 7, 15, 13)
      Gx.DrawLine(bmpPen, 9, 14, 15, 8)
      Gx.DrawLine(bmpPen, 8, 14, 15, 7)
      Gx.DrawLine(bmpPen, 8, 13, 14, 7)

    End Using
    Return bmp

  End Function


  ''' <summary>
  ''' Draws a 16x16 badge: a black outer circle, a white inner ring, a yellow fill and a white X in
  ''' the middle. Each diagonal of the X is drawn three times, one pixel apart, for thickness.
  ''' </summary>
  Private Function GetBitmapDirError() As System.Drawing.Bitmap
    Dim bmp As New System.Drawing.Bitmap(16, 16)

    Using Gx As Graphics = Graphics.FromImage(bmp)

      Dim bmpPen As New Pen(System.Drawing.ColorTranslator.FromOle(RGB(0, 0, 0)), 1.0F)
      Dim bmpBrush As New SolidBrush(System.Drawing.ColorTranslator.FromOle(RGB(234, 222, 0)))
      Dim bmpPenWhite As New Pen(System.Drawing.ColorTranslator.FromOle(RGB(255, 255, 255)), 1.0F)
      Gx.DrawEllipse(bmpPen, 1, 1, 14, 14)
      Gx.DrawEllipse(bmpPenWhite, 2, 2, 12, 12)
      Gx.FillEllipse(bmpBrush, 2, 2, 12, 12)

      Gx.DrawLine(bmpPenWhite, 5, 6, 10, 11)
      Gx.DrawLine(bmpPenWhite, 6, 6, 10, 10)
      Gx.DrawLine(bmpPenWhite, 6, 5, 11, 10)
      Gx.DrawLine(bmpPenWhite, 5, 10, 10, 5)
      Gx.DrawLine(bmpPenWhite, 6, 10, 10, 6)
      Gx.DrawLine(bmpPenWhite, 6, 11, 11, 6)

    End Using
    Return bmp

  End Function

  ''' <summary>
  ''' Same shape and strokes as GetBitmapDirError; only the fill color differs (red instead of
  ''' yellow).
  ''' </summary>
  Private Function GetBitmapFileError() As System.Drawing.Bitmap
    Dim bmp As New System.Drawing.Bitmap(16, 16)

    Using Gx As Graphics = Graphics.FromImage(bmp)

      Dim bmpPen As New Pen(System.Drawing.ColorTranslator.FromOle(RGB(0, 0, 0)), 1.0F)
      Dim bmpBrush As New SolidBrush(System.Drawing.ColorTranslator.FromOle(RGB(218, 8, 8)))
      Dim bmpPenWhite As New Pen(System.Drawing.ColorTranslator.FromOle(RGB(255, 255, 255)), 1.0F)
      Gx.DrawEllipse(bmpPen, 1, 1, 14, 14)
      Gx.DrawEllipse(bmpPenWhite, 2, 2, 12, 12)
      Gx.FillEllipse(bmpBrush, 2, 2, 12, 12)

      Gx.DrawLine(bmpPenWhite, 5, 6, 10, 11)
      Gx.DrawLine(bmpPenWhite, 6, 6, 10, 10)
      Gx.DrawLine(bmpPenWhite, 6, 5, 11, 10)
      Gx.DrawLine(bmpPenWhite, 5, 10, 10, 5)
      Gx.DrawLine(bmpPenWhite, 6, 10, 10, 6)
      Gx.DrawLine(bmpPenWhite, 6, 11, 11, 6)

    End Using
    Return bmp

  End Function


  ''' <summary>
  ''' Like TreeViewNodeAddDir, but the last segment becomes a file node, and paths through zip
  ''' archives are styled by their role. Example: an entry "C:\A\b.zip\sub\f.txt" with ZipFullName
  ''' "C:\A\b.zip" produces "C:\A" as a plain directory and leaves "C:\A\b.zip" untouched as the zip
  ''' root. It then makes "C:\A\b.zip\sub" a zip directory and "…\f.txt" a zip entry. An invalid
  ''' path gets a top-level error node and the method returns early.
  ''' </summary>
  Private Sub TreeViewNodeAddFile(ByRef objCamFile As CamFile)
    If _FileSearchThumbsBbShow OrElse objCamFile.Filename.ToLower <> "Thumbs.db".ToLower Then
      Dim n1 As UltraTreeNode = Nothing

      If Not EvteVik.EvteVik.IsPathValid(objCamFile.FullName) Then
        With UltraTree1
          If .Nodes.Exists(objCamFile.FullName) Then
            n1 = .Nodes(objCamFile.FullName)
          Else
            n1 = .Nodes.Add(objCamFile.FullName, objCamFile.FullName)
          End If
        End With 'UltraTree1

        'SortDummy
        n1.SetCellValue(_utncNodeSort, String.Format("{0:d}_{1}", EnumNodeSort.enmFileError, objCamFile.FullName))
        n1.SetCellValue(_utncNodeMode, String.Format("{0:d}", EnumNodeMode.enmError))

        DirectCast(n1, Infragistics.Shared.SubObjectBase).Tag = EnumNodeMode.enmError

        n1.Override.ResetNodeAppearance()

        n1.Override.NodeAppearance.Image = _dicBmp("FileError")
        Exit Sub
      End If

      Dim strRoot As String = System.IO.Path.GetPathRoot(objCamFile.FullName).TrimEnd("\"c)
      Dim strExtension As String = System.IO.Path.GetExtension(objCamFile.FullName)
      Dim lstStr As New List(Of String)
      lstStr.Add(strRoot)
      lstStr.AddRange(objCamFile.FullName.Substring(strRoot.Length).Split({IO.Path.DirectorySeparatorChar}, StringSplitOptions.RemoveEmptyEntries))

      ' strPath is the directory checked for existence at the root step. For zip items with a
      ' ZipFullName, it is the directory that holds the archive, because the path inside the
      ' archive is not a directory on disk.
      Dim strPath As String = System.IO.Path.GetDirectoryName(objCamFile.FullName)
      If objCamFile.IsZipFile OrElse objCamFile.IsZipEntry Then
        If objCamFile.ZipFullName.Length > 0 Then
          strPath = System.IO.Path.GetDirectoryName(objCamFile.ZipFullName)
        End If
      End If

      Dim strKeyOld As String = String.Empty
      Dim strKeyCurrent As String = String.Empty

      Dim bNodeParentExists As Boolean = False
      Dim bNodeCurrentPathExists As Boolean = False
      Dim bNodeCurrentIsShareFile As Boolean = False

      For i As Integer = 0 To lstStr.Count - 1
        strKeyCurrent = lstStr(i)

        If i = 0 Then
          strKeyOld = strKeyCurrent

          'Root
          With UltraTree1
            If .Nodes.Exists(strKeyOld) Then
              n1 = .Nodes(strKeyOld)
            Else
              n1 = .Nodes.Add(strKeyOld, strKeyCurrent)
            End If
          End With 'UltraTree1

          bNodeParentExists = EvteVik.EvteVik.DirectoryExists(strKeyOld)
          If bNodeParentExists Then bNodeCurrentPathExists = EvteVik.EvteVik.DirectoryExists(strPath)

          n1.SetCellValue(_utncNodeSort, String.Format("{0:d}_{1}", EnumNodeSort.enmDir, strKeyCurrent))
          n1.SetCellValue(_utncNodeMode, String.Format("{0:d}", EnumNodeMode.enmError))

          If DirLocked(n1.Key) Then
            DirectCast(n1, Infragistics.Shared.SubObjectBase).Tag = EnumNodeMode.enmDir
            n1.SetCellValue(_utncNodeMode, String.Format("{0:d}", EnumNodeMode.enmDir))
          Else
            DirectCast(n1, Infragistics.Shared.SubObjectBase).Tag = EnumNodeMode.enmDirDrop
            n1.SetCellValue(_utncNodeMode, String.Format("{0:d}", EnumNodeMode.enmDirDrop))
          End If


          If bNodeParentExists Then
            If Not _dicBmp.ContainsKey(strKeyOld) Then
              _dicBmp.Add(strKeyOld, MyIcon.GetSmallIcon(strKeyOld).ToBitmap)
            End If
            n1.Override.ResetNodeAppearance()
            n1.Override.NodeAppearance.Image = _dicBmp(strKeyOld)
          Else
            n1.Override.NodeAppearance.ForeColor = Color.Gray
            If strKeyOld.StartsWith("\\") Then
              n1.Override.NodeAppearance.Image = _dicBmp("DriveMissing")
            Else
              n1.Override.NodeAppearance.Image = _dicBmp("RootMissing")
            End If
          End If

        Else
          strKeyOld = strKeyOld.TrimEnd(IO.Path.DirectorySeparatorChar) & IO.Path.DirectorySeparatorChar & strKeyCurrent
          If n1.Nodes.Exists(strKeyOld) Then
            n1 = n1.Nodes(strKeyOld)
          Else
            n1 = n1.Nodes.Add(strKeyOld, strKeyCurrent)
          End If

          ' The order of these branches matters. The zip-root test must come before the
          ' zip-directory StartsWith test, otherwise the archive node would be restyled as a zip
          ' directory. The entry test must also come first, because the entry's own key also
          ' starts with ZipFullName.
          If objCamFile.IsZipFile AndAlso strKeyOld = objCamFile.FullName Then
            'Zip file
            n1.SetCellValue(_utncNodeSort, String.Format("{0:d}_{1}", EnumNodeSort.enmFile, strKeyCurrent))

            If Not _dicBmp.ContainsKey(strExtension) Then
              _dicBmp.Add(strExtension, MyIcon.GetSmallIcon(strExtension).ToBitmap)
            End If

            n1.Override.ResetNodeAppearance()
            n1.Override.NodeAppearance.Image = _dicBmp(strExtension)

            DirectCast(n1, Infragistics.Shared.SubObjectBase).Tag = EnumNodeMode.enmFileDrag
            n1.SetCellValue(_utncNodeMode, String.Format("{0:d}", EnumNodeMode.enmFileDrag))
            n1.Override.NodeAppearance.ForeColor = Color.Navy
          ElseIf objCamFile.IsZipEntry AndAlso strKeyOld.StartsWith(objCamFile.ZipFullName, StringComparison.CurrentCultureIgnoreCase) AndAlso strKeyOld = objCamFile.ZipFullName Then
            'Zip root
          ElseIf objCamFile.IsZipEntry AndAlso strKeyOld = objCamFile.FullName Then
            'File in ZipDir
            n1.SetCellValue(_utncNodeSort, String.Format("{0:d}_{1}", EnumNodeSort.enmFile, strKeyCurrent))

            DirectCast(n1, Infragistics.Shared.SubObjectBase).Tag = EnumNodeMode.enmZipFileEntry
            n1.SetCellValue(_utncNodeMode, String.Format("{0:d}", EnumNodeMode.enmZipFileEntry))
            n1.Override.NodeAppearance.ForeColor = Color.SteelBlue

            Try
              ' The icon is set only when the node has none yet, so an existing image is kept. A
              ' failing icon lookup is swallowed and leaves the node without an image.
              If n1.Override.NodeAppearance.Image Is Nothing Then
                If Not _dicBmp.ContainsKey(strExtension) Then
                  ' Extension-less files share the empty-string cache key, so the first such
                  ' file's icon is reused for all of them, here and in ListViewItemAdd.
                  If strExtension.Length = 0 Then
                    _dicBmp.Add(strExtension, MyIcon.GetSmallIcon(strKeyOld).ToBitmap)
                  Else
                    _dicBmp.Add(strExtension, MyIcon.GetSmallIcon(strExtension).ToBitmap)
                  End If
                End If

                n1.Override.NodeAppearance.Image = _dicBmp(strExtension)
              End If
            Catch ex As Exception

            End Try
          ElseIf objCamFile.IsZipEntry AndAlso strKeyOld.StartsWith(objCamFile.ZipFullName, StringComparison.CurrentCultureIgnoreCase) Then
            'ZipDir
            n1.SetCellValue(_utncNodeSort, String.Format("{0:d}_{1}", EnumNodeSort.enmDir, strKeyCurrent))

            n1.Override.ResetNodeAppearance()
            n1.Override.NodeAppearance.Image = _dicBmp("Dir")

            DirectCast(n1, Infragistics.Shared.SubObjectBase).Tag = EnumNodeMode.enmDirZip
            n1.SetCellValue(_utncNodeMode, String.Format("{0:d}", EnumNodeMode.enmDirZip))
            n1.Override.NodeAppearance.ForeColor = Color.SteelBlue
          ElseIf strKeyOld = objCamFile.FullName Then
            'File
            n1.SetCellValue(_utncNodeSort, String.Format("{0:d}_{1}", EnumNodeSort.enmFile, strKeyCurrent))

            DirectCast(n1, Infragistics.Shared.SubObjectBase).Tag = EnumNodeMode.enmFileDrag
            n1.SetCellValue(_utncNodeMode, String.Format("{0:d}", EnumNodeMode.enmFileDrag))
            ' This clears any back color the file node carries from earlier styling.
            n1.Override.NodeAppearance.ResetBackColor()

            Try
              If n1.Override.NodeAppearance.Image Is Nothing Then

                If Not _dicBmp.ContainsKey(strExtension) Then
                  If strExtension.Length = 0 Then
                    _dicBmp.Add(strExtension, MyIcon.GetSmallIcon(strKeyOld).ToBitmap)
                  Else
                    _dicBmp.Add(strExtension, MyIcon.GetSmallIcon(strExtension).ToBitmap)
                  End If
                End If

                n1.Override.NodeAppearance.Image = _dicBmp(strExtension)
              End If
            Catch ex As Exception

            End Try

          Else
            'Dir
            n1.SetCellValue(_utncNodeSort, String.Format("{0:d}_{1}", EnumNodeSort.enmDir, strKeyCurrent))

            ' bNodeCurrentPathExists here refers to strPath, the file's directory. When that
            ' directory exists, every directory segment shows normally without a per-segment disk
            ' check.
            If bNodeCurrentPathExists Then
              bNodeCurrentIsShareFile = True
            ElseIf bNodeParentExists Then
              bNodeCurrentIsShareFile = System.IO.Directory.Exists(strKeyOld)
            End If

            If DirLocked(n1.Key) Then
              DirectCast(n1, Infragistics.Shared.SubObjectBase).Tag = EnumNodeMode.enmDir
              n1.SetCellValue(_utncNodeMode, String.Format("{0:d}", EnumNodeMode.enmDir))
            Else
              DirectCast(n1, Infragistics.Shared.SubObjectBase).Tag = EnumNodeMode.enmDirDrop
              n1.SetCellValue(_utncNodeMode, String.Format("{0:d}", EnumNodeMode.enmDirDrop))
            End If

            If bNodeCurrentIsShareFile Then
              n1.Override.ResetNodeAppearance()
              n1.Override.NodeAppearance.Image = _dicBmp("Dir")
            Else
              n1.Override.NodeAppearance.ForeColor = Color.Gray
              n1.Override.NodeAppearance.Image = _dicBmp("DirMissing")
            End If
          End If
        End If
      Next 'For i As Integer = 0 To lstStr.Count - 1

    End If
  End Sub
#End Region 'FileTreeView
#Region "Events"
  ''' <summary>
  ''' Double-clicking a list item opens the file through the shell, using the path decoded from the
  ''' item key, but only when double-click execution is turned on. Any error is shown in a message
  ''' box.
  ''' </summary>
  Private Sub UltraListView1_ItemDoubleClick(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinListView.ItemDoubleClickEventArgs) Handles UltraListView1.ItemDoubleClick
    Try
      If _FileSearchDoubleClickShellExecuteMode Then
        Dim strFileKey As String = ListViewKeyToFile(e.Item.Key)
        clsGlobal.Pro.ShellExecute(strFileKey)
      End If
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly)
    End Try
  End Sub
  ''' <summary>
  ''' Tree keys are full paths. Keys that are not existing files on disk, such as directory nodes,
  ''' end the handler without doing anything.
  ''' </summary>
  Private Sub UltraTree1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles UltraTree1.DoubleClick
    Try
      If _FileSearchDoubleClickShellExecuteMode Then
        If UltraTree1.ActiveNode Is Nothing Then Exit Sub
        Dim strFileKey As String = UltraTree1.ActiveNode.Key
        If Not System.IO.File.Exists(strFileKey) Then Exit Sub

        ' Holding F2 while double-clicking a .msg file shows the message's properties in a dialog
        ' instead of opening the file.
        If strFileKey.EndsWith(".msg", StringComparison.CurrentCultureIgnoreCase) AndAlso WinApi.IsKeyDown(Keys.F2) Then
          Dim msg As New VirtualFileDataObject.OutlookStorage.Message(strFileKey)
          Dim strInfo As String
          Try
            strInfo = msg.GetMapiProperties
            ' "SentOn: " is padded to 12 characters, the length of "ReceivedOn: ", so the two date
            ' values line up in the fixed-width font.
            strInfo = "SentOn: ".PadRight(12, " "c) & msg.SentOn.ToString & vbCrLf & "ReceivedOn: " & msg.ReceivedOn.ToString & vbCrLf & vbCrLf & strInfo
          Finally
            ' Finally disposes the message even if reading its properties throws; the exception
            ' then reaches the outer Catch.
            msg.Dispose()
          End Try

          Using dlg As New dlgInfo
            dlg.Name = "dlgInfo"
            dlg.Text = clsGlobal.Rm.GetString(dlg.Name & "_Text", "CAMMAN Info ..")
            dlg.Icon = clsGlobal.Rm.GetIcon("dlgInfo")

            Dim tb As New System.Windows.Forms.TextBox
            dlg.Panel1.Controls.Add(tb)
            tb.Font = New System.Drawing.Font("Consolas", 10)
            tb.Dock = System.Windows.Forms.DockStyle.Fill
            tb.WordWrap = False
            tb.Multiline = True
            tb.ScrollBars = ScrollBars.Vertical
            tb.Text = strInfo

            ' The dialog is only for viewing, so its result is not used.
            If dlg.ShowDialog(Me) = DialogResult.OK Then

            End If
            ' The font made for the text box is disposed here; the dialog itself is disposed by
            ' the Using block.
            tb.Font.Dispose()
          End Using

        Else
          clsGlobal.Pro.ShellExecute(strFileKey)
        End If
      End If
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly)
    End Try
  End Sub
#End Region 'Events

  ''' <summary>
  ''' Requery must run before DataLoad so that the reload sees the new results. It gets the parent
  ''' form, the configured timeout and a localized progress caption. Errors go to ErrorAdd instead
  ''' of a message box.
  ''' </summary>
  Private Sub FileFilterRun()
    Try
      _CamFiles.Requery(Me.ParentForm, clsGlobal.TaskTimeoutCamFiles, clsGlobal.Rm.GetString("msg_GetCamFiles", "Dateien laden"))
      DataLoad()
    Catch ex As Exception
      ErrorAdd(ex.ToString)
    End Try
  End Sub


  Private Sub UltraTree1_MouseEnterElement(ByVal sender As Object, ByVal e As Infragistics.Win.UIElementEventArgs) Handles UltraTree1.MouseEnterElement

  End Sub

End Class
