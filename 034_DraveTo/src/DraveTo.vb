' Copies the resources embedded in a compiled assembly into a caller-supplied DataSet, one
' language column at a time. Read loads the assembly from a path, opens each manifest resource
' with a ResourceReader and walks its entries. Strings go to ds.Tables(1), while bitmaps and icons
' go to ds.Tables(0) along with their type name and size. Rows are matched by primary key, so a
' later call with another col fills a different column of the same rows. The tables and their
' primary keys must already exist in ds before the call.
Imports System.Drawing
Imports System.Security.Permissions


''' <summary>
''' Interface through which Read is called; together with MarshalByRefObject on the class, a caller
''' in another application domain can invoke it by reference.
''' </summary>
Public Interface IDraveTo
    Sub Read(ByRef ds As DataSet, ByVal file As String, ByVal col As String, ByVal basefilename As String)
End Interface


Public Class DraveTo
    Inherits System.MarshalByRefObject
    Implements IDraveTo


    '结构~~~在ds的ds.Tables(0)中~~~~~~~~~~~~~~~~~~~~~~~
    'Filename  Key  Type  Width Height  cht chs eng
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    '在ds的ds.Tables(1)中
    'Key  cht chs eng
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    Public Sub Read(ByRef ds As DataSet, ByVal file As String, ByVal col As String, ByVal filename As String) Implements IDraveTo.Read
        Try
            Dim isfound As Boolean = False
            ' The Filename column on Tables(0) sets the key shape for both tables. When it exists,
            ' each Find uses the pair {filename, key}, e.g. {"a.dll", "Title"}, so equal keys from
            ' different files stay in separate rows; otherwise the key alone is used.
            isfound = ds.Tables(0).Columns.Contains("Filename")

            Dim strKey As String = String.Empty
            Dim strValue As String = String.Empty
            Dim mDataRow As DataRow = Nothing
            '装载程序集
            Dim ass As Reflection.Assembly = System.Reflection.Assembly.LoadFrom(file)
            '枚举出所有指定程序集里的所有资源文件名
            Dim names As String() = ass.GetManifestResourceNames()
            ' Each manifest resource is opened as a .resources stream; one in another format makes
            ' the ResourceReader constructor throw, which ends the whole Read through the outer
            ' Catch.
            For Each item In names
                '得到当前要处理的资源文件的流
                Dim stmRes As System.IO.Stream = ass.GetManifestResourceStream(item)
                '创建一个资源读取器，用于读取资源
                Dim rscReader As Resources.ResourceReader = Nothing
                Try
                    rscReader = New Resources.ResourceReader(stmRes)
                    Dim mDictionaryEntry As IDictionaryEnumerator = rscReader.GetEnumerator()
                    While mDictionaryEntry.MoveNext
                        ' Entries whose value is not a String, Bitmap or Icon are skipped.
                        If TypeOf (mDictionaryEntry.Value) Is String Then
                            strKey = mDictionaryEntry.Key
                            strValue = mDictionaryEntry.Value.ToString()
                            If isfound Then
                                mDataRow = ds.Tables(1).Rows.Find(New Object() {filename, strKey})
                            Else
                                mDataRow = ds.Tables(1).Rows.Find(strKey)
                            End If

                            ' An existing row only gets its col cell overwritten, so language
                            ' columns filled by earlier calls stay intact.
                            If Not mDataRow Is Nothing Then
                                mDataRow(col) = strValue
                            Else
                                Dim added As DataRow = ds.Tables(1).NewRow()
                                If isfound Then
                                    added("Filename") = filename
                                End If
                                added("Key") = strKey
                                added(col) = strValue
                                ds.Tables(1).Rows.Add(added)
                            End If
                        ElseIf TypeOf (mDictionaryEntry.Value) Is Bitmap Then
                            strKey = mDictionaryEntry.Key
                            Dim bmpValue As System.Drawing.Bitmap = mDictionaryEntry.Value

                            If isfound Then
                                mDataRow = ds.Tables(0).Rows.Find(New Object() {filename, strKey})
                            Else
                                mDataRow = ds.Tables(0).Rows.Find(strKey)
                            End If

                            If Not mDataRow Is Nothing Then
                                mDataRow(col) = bmpValue
                            Else
                                Dim added As DataRow = ds.Tables(0).NewRow()
                                If isfound Then added("Filename") = filename
                                added("Key") = strKey
                                ' Type, Width and Height are set only when the image row is first
                                ' created; later calls for other columns leave them as first
                                ' recorded.
                                added("Type") = mDictionaryEntry.Value.GetType().ToString()
                                added("Width") = bmpValue.Size.Width
                                added("Height") = bmpValue.Size.Height
                                added(col) = bmpValue

                                ds.Tables(0).Rows.Add(added)
                            End If
                        ElseIf TypeOf (mDictionaryEntry.Value) Is Icon Then
                            strKey = mDictionaryEntry.Key
                            Dim icoValue As System.Drawing.Icon = mDictionaryEntry.Value
                            If isfound Then
                                mDataRow = ds.Tables(0).Rows.Find(New Object() {filename, strKey})
                            Else
                                mDataRow = ds.Tables(0).Rows.Find(strKey)
                            End If

                            If Not mDataRow Is Nothing Then
                                ' Icons are stored converted to Bitmap, so the image column holds
                                ' Bitmaps for both kinds, while Type still records the Icon type
                                ' name.
                                mDataRow(col) = icoValue.ToBitmap()
                            Else
                                Dim added As DataRow = ds.Tables(0).NewRow()
                                If isfound Then added("Filename") = filename
                                added("Key") = strKey
                                added("Type") = mDictionaryEntry.Value.GetType().ToString()
                                added("Width") = icoValue.Size.Width
                                added("Height") = icoValue.Size.Height
                                added(col) = icoValue.ToBitmap()
                                ds.Tables(0).Rows.Add(added)
                            End If
                        End If
                    End While
                Finally
                    ' Closing the reader also closes the stream it wraps, so the stream is closed
                    ' directly only when the reader was never created.
                    If rscReader IsNot Nothing Then
                        rscReader.Close()
                    ElseIf stmRes IsNot Nothing Then
                        stmRes.Close()
                    End If
                End Try
            Next
            ass = Nothing
        Catch ex As Exception
            ' Failures are shown in a message box rather than rethrown, so the caller gets no
            ' exception and ds keeps the rows written before the failure.
            MsgBox(ex.Message & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical)
        End Try
    End Sub
End Class
