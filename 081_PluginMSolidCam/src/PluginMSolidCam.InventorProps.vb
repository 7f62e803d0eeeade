' Writes user-defined properties into documents of a host application through late-bound COM
' calls, and manages the COM link to the application held in _swApp. Property values come from
' GetDicProps and are applied either through an apprentice server created per call or through the
' running application in _ivApp. GetSwApp attaches to a running instance or starts the configured
' program and polls until it registers, while ReleaseSwAppCOMReference drops that link. All state
' is shared: _ivApp, _swApp, _programPath, _timeoutMs, _startupDelay and _fileDirectory.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports MelneNor
Imports LSE = GalbeVex.LocalizedProperty.PropItem.ClassSolidEdge
Imports LSI = GalbeVex.LocalizedProperty.PropItem.ClassSolidInventor
Imports LSW = GalbeVex.LocalizedProperty.PropItem.ClassSolidWorks


  Partial Public Class PluginMSolidCam

#Region "Privates"



#End Region


#Region "Properties"

#End Region


#Region "Constructor"

#End Region


#Region "Methods private"


    ''' <summary>
    ''' Adds the property with a placeholder of a matching kind, then assigns the real value.
    ''' Integers get a Double placeholder 0.0, and any unmatched type gets a single-space string.
    ''' </summary>
    Private Shared Sub ivAddPropItemValue(ByRef ivPSet As Object, name As String, value As Object)
      If TypeOf value Is Boolean Then
        ivPSet.Add(True, name)
        ivPSet.Item(name).Value = value

      ElseIf TypeOf value Is DateTime Then
        ivPSet.Add(Now, name)
        ivPSet.Item(name).Value = value

      ElseIf TypeOf value Is Integer Then
        ivPSet.Add(0.0, name)
        ivPSet.Item(name).Value = value

      ElseIf TypeOf value Is Double Then
        ivPSet.Add(0.0, name)
        ivPSet.Item(name).Value = value

      ElseIf TypeOf value Is String Then
        ivPSet.Add(" ", name)
        ivPSet.Item(name).Value = value

      Else
        ivPSet.Add(" ", name)
        ivPSet.Item(name).Value = value

      End If

    End Sub

    ''' <summary>
    ''' File names are compared case-insensitively. An already loaded document is given a view if it
    ''' has none, then activated, changed and saved but left open. Otherwise it is opened, changed,
    ''' saved and closed.
    ''' </summary>
    Private Shared Sub IvAsSetProps2(ivAsDocFullName As String)
      Dim ivAsDocFullName1 As String = ivAsDocFullName
      Dim ext As String = Path.GetExtension(ivAsDocFullName)

      Dim ivDocument As Object = Nothing

      For Each itm As Object In _ivApp.Documents
        If itm.FullFileName.ToString.ToLower = ivAsDocFullName1.ToLower Then
          If itm.Views.Count = 0 Then
            itm.Views.Add()
          End If
          itm.Activate()
          IvSetProps(itm)
          itm.Save()
          Exit Sub
        End If
      Next

      ivDocument = _ivApp.Documents.Open(ivAsDocFullName1)
      IvSetProps(ivDocument)
      ivDocument.Save()
      ivDocument.Close(True)

    End Sub

    ''' <summary>
    ''' For each entry, a Nothing value deletes the property. A value of the same type is written
    ''' only when its text differs. A value of another type deletes the property and adds it again;
    ''' for example, an Integer 2 replaced by the String "B" is recreated as a string.
    ''' </summary>
    Private Shared Sub IvAsSetProps(ivAsDocFullName As String)

      Dim dic As IDictionary(Of String, Object) = GetDicProps()
      If IsNothing(dic) OrElse dic.Count = 0 Then Exit Sub

      ' The server is created for each call and released in the Finally block, even when opening
      ' or writing fails.
      Dim ivApprenticeServer As Object = Activator.CreateInstance(Type.GetTypeFromProgID("Inventor.ApprenticeServer"))

      Dim ivAsDoc As Object = Nothing

      Try
        ivAsDoc = ivApprenticeServer.Open(ivAsDocFullName)
        Dim ivPropSets As Object = ivAsDoc.PropertySets("User Defined Properties")

        For Each keyValuePair As KeyValuePair(Of String, Object) In dic
          Dim key As String = keyValuePair.Key
          Dim value As Object = keyValuePair.Value
          Try
            Try

              ' Item throws when the key is missing, so the inner Catch adds the property instead,
              ' unless the value is Nothing.
              Dim i As Object = ivPropSets.Item(key)
              If IsNothing(value) Then
                i.Delete()
              Else
                If i.Value.GetType() = value.GetType() Then
                  If i.Value.ToString <> value.ToString Then
                    i.Value = value
                  End If
                Else
                  i.Delete()
                  ivPropSets.Add(Convert.ChangeType(value, value.GetType()), key)
                End If
              End If

            Catch ex As Exception
              If Not IsNothing(value) Then
                ivPropSets.Add(Convert.ChangeType(value, value.GetType()), key)
              End If
            End Try

          Catch ex As Exception
            ' A failure on one key is reported and the loop moves on to the remaining keys.
            MyMsgBox.Show(key & vbCrLf & ex.ToString, MsgBoxStyle.OkOnly, "Error")
          End Try
        Next

        ' Changes are written to the file once, after every key has been handled.
        ivAsDoc.PropertySets.FlushToFile()
      Finally
        If ivAsDoc IsNot Nothing Then ivAsDoc.Close()
        ivApprenticeServer.Close()
        Marshal.FinalReleaseComObject(ivApprenticeServer)
      End Try

    End Sub

    Private Shared Sub IvDocShow()
      Dim doc As Object

      Try
        doc = _ivApp.ActiveDocument
        If doc Is Nothing Then Exit Sub

        If doc.Views.Count = 0 Then Exit Sub
        ' Only the first view is checked; one specific window-state value is replaced by another.
        If doc.Views(1).WindowState = &H7F03 Then doc.Views(1).WindowState = &H7F02

        ' Any error here is silently ignored.
        doc = Nothing

      Catch ex As Exception

      End Try

    End Sub

    Private Shared Sub IvWorkingDirectorySet()
      Try
        Dim wpaths As Object = _ivApp.DesignProjectManager.ActiveDesignProject.WorkgroupPaths

        For Each wpath As Object In wpaths
          ' Only workgroup paths of this type are redirected to _fileDirectory. The stored path is
          ' compared with the lowercased directory, so a path that differs only in letter case is
          ' rewritten too.
          If wpath.Type = 50432256 Then
            If wpath.Path <> _fileDirectory.ToLower Then wpath.Path = _fileDirectory
          End If
        Next
      Catch ex As Exception
        MsgBox(ex.Message, vbCritical)

      End Try

    End Sub

    Private Shared Function GetSwApp() As Boolean
      Dim pgId As String = _ProgId
      Dim ty As Type

      Try
        ty = Type.GetTypeFromProgID(pgId)
        _swApp = Marshal.GetActiveObject(pgId)
        _swApp.Visible = True
        Return True

      Catch ex As Exception
        Try
          ' Where the configured program is not there, the application registered for the ProgID is
          ' created.
          If Not File.Exists(_programPath) Then
            _swApp = CreateObject(pgId)
            _swApp.Visible = True
            Return True
          End If

          Dim sw As New Stopwatch
          Dim timeoutMilliSeconds As Long = _timeoutMs
          sw.Start()

          ' Reached only when no running instance could be obtained and _programPath exists.
          Dim prs As Process = Process.Start(New ProcessStartInfo(_programPath, Nothing) With {.WorkingDirectory = _workingDirectory})
          ' Each round waits up to 500 ms for input idle and then sleeps another 500 ms.
          Do Until prs.WaitForInputIdle(500)
            If sw.ElapsedMilliseconds >= timeoutMilliSeconds Then
              MyMsgBox.Show(clsGlobal.ResourceManager.GetString("MSG_Timeout", "Timeout by start process : '{0}'!", _programPath), MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
              prs.Dispose()
              Return False
            End If
            Threading.Thread.Sleep(500)
          Loop
          sw.Stop()
          prs.Dispose()
          prs = Nothing

          Threading.Thread.Sleep(_startupDelay)

          ' Start resumes the stopwatch without resetting it, so both waits share one _timeoutMs
          ' budget; the _startupDelay sleep is not counted. For example, with 30000 ms and 10000
          ' ms spent reaching idle, about 20000 ms remain for registration.
          sw.Start()
          Do Until Not IsNothing(_swApp)
            Try
              _swApp = Marshal.GetActiveObject(pgId)
              _swApp.Visible = True
              Exit Do

            Catch ex1 As Exception
              _swApp = Nothing
            End Try

            If sw.ElapsedMilliseconds >= timeoutMilliSeconds Then
              MyMsgBox.Show(clsGlobal.ResourceManager.GetString("MSG_TimeoutGetActiveObject", "Timeout by GetActiveObject : '{0}'!", pgId), MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
              Return False
            End If
            Threading.Thread.Sleep(500)
          Loop
          sw.Stop()

          Return True

        Catch
          ' Errors from the launch path go to the caller rather than returning False.
          Throw

        End Try

      End Try

    End Function

    Private Shared Sub ReleaseSwAppCOMReference()
      If Not _swApp Is Nothing Then
        If Marshal.IsComObject(_swApp) Then Marshal.FinalReleaseComObject(_swApp)

        _swApp = Nothing

        ' Collecting twice around WaitForPendingFinalizers lets the finalizers of released runtime
        ' wrappers run before returning.
        GC.Collect()
        GC.WaitForPendingFinalizers()
        GC.Collect()
      End If
    End Sub


#End Region


  End Class
