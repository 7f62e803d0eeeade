''' <summary>
''' Opens or creates a TopSolid document through COM late binding and writes values from a data row
''' into its properties. Open first reloads every setting into the shared fields. GetApp then
''' attaches to a running instance by class name, or starts the configured program through
''' GetAppFromPrg, or creates the instance by COM. The file is matched among the open documents,
''' opened from disk, or added and saved when it does not exist yet, and PropertySet fills its
''' prefixed element properties.
''' </summary>
Public Class clsTopSolid
#Region "Enum's"
  Private Enum IvDocumentTypeEnum
    kDrawingDocumentObject = 12292    'Declares a drawing. 
    kAssemblyDocumentObject = 12291   'Declares an assembly. 
    kPresentationDocumentObject = 12293   'Declares a presentation. 
    kPartDocumentObject = 12290   'Declares a part. 
    kUnknownDocumentObject = 12289   'Unknown. 
  End Enum
#End Region ' Enum's
  ''' <summary>
  ''' Defaults hold only until Open reloads them from settings; GetApp and GetAppFromPrg read these
  ''' fields, so Open must set them first.
  ''' </summary>
  Private Shared _Classname As String = "TopSolid.Application"
  Private Shared _Prg As String = ""
  Private Shared _Args As String = ""
  Private Shared _Wrd As String = ""
  Private Shared _wt As Integer = 1000
  Private Shared _TplDir As String = ""
#Region "Main"
  Public Shared Sub Open(ByVal file As String)
    Try
      ' Each setting falls back to the second argument; the class name keeps its current value as
      ' its default.
      _Classname = CStr(clsGlobal.StA("TopSolidClassname", _Classname))
      _Prg = CStr(clsGlobal.StA("TopSolidPrg", ""))
      _Args = CStr(clsGlobal.StA("TopSolidArgs", ""))
      _Wrd = CStr(clsGlobal.StA("TopSolidWrd", ""))
      _wt = CInt(clsGlobal.StA("TopSolidWt", 1000))
      _TplDir = CStr(clsGlobal.StA("TopSolidTplDir", ""))
      If _TplDir.Length > 0 Then _TplDir = EvteVik.EvteVik.PathReplacePlaceholder(_TplDir)

      Dim app As Object = GetApp()
      AppActivate2(app)
      Dim doc As Object = Nothing
      ' An existing file is first searched among the open documents, so it is not opened twice. A
      ' missing path becomes a new document, saved there after its directory is created.
      If IO.File.Exists(file) Then
        doc = GetDoc(app, file)
        If doc IsNot Nothing Then
          doc.Visible = True
        Else
          doc = app.Documents.Open(file)
        End If
      Else
        doc = app.Documents.Add(file)
        EvteVik.EvteVik.FileDirectoryCreate(file)
        doc.SaveAs(file, False)
      End If
      PropertySet(doc)
    Catch ex As System.Exception
      ' Every failure, including ones rethrown by the helpers, ends in this message box, so Open
      ' does not throw to its caller.
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub ' Open
  Private Shared Function GetApp() As Object
    Try
      Dim app As Object = Nothing
      Try
        ' GetObject with an empty path attaches to a running instance and throws when none is
        ' registered, which selects the start branch.
        app = GetObject(, _Classname)
      Catch ex As Exception
        ' An existing executable is started and awaited; otherwise COM creates the instance from
        ' the class name alone.
        If IO.File.Exists(_Prg) Then
          GetAppFromPrg()
          app = GetObject(, _Classname)
        Else
          app = CreateObject(_Classname)
        End If
      End Try
      app.visible = True
      Return app
    Catch ex As System.Exception
      Throw
    End Try
  End Function ' GetApp
  Private Shared Sub GetAppFromPrg()
    Try
      Dim app As Object = Nothing
      Dim stw As New Stopwatch
      ' One 50 s limit covers all three waits, because Start after Stop resumes the elapsed total
      ' instead of resetting it. For example, 20 s spent waiting for input idle leaves 30 s for
      ' GetObject and IsReady together.
      Const iTimeOutMS As Long = 50 * 1000
      stw.Start()
      Dim psi As New ProcessStartInfo(_Prg, _Args)
      If IO.Directory.Exists(_Wrd) Then psi.WorkingDirectory = _Wrd
      Dim prc As Process = Process.Start(psi)
      ' WaitForInputIdle(500) plus Sleep(500) polls about once a second until the process has a
      ' message loop. On timeout the user is told and the method returns.
      Do While Not prc.WaitForInputIdle(500)
        If stw.ElapsedMilliseconds >= iTimeOutMS Then
          MelneNor.MyMsgBox.Show("Timeout by start process : '" & _Prg & "'!",
                               MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal,
                               My.Application.Info.AssemblyName)
          prc.Dispose()
          Exit Sub
        Else
          System.Threading.Thread.Sleep(500)
        End If
      Loop
      stw.Stop()
      prc.Dispose()
      prc = Nothing
      ' _wt adds a fixed pause in milliseconds, 1000 by default, before the first GetObject
      ' attempt.
      System.Threading.Thread.Sleep(_wt)

      stw.Start()
      ' The application may register for GetObject only some time after it starts, so failures are
      ' swallowed and retried every 500 ms.
      Do While IsNothing(app)
        Try
          app = GetObject(, _Classname)
          app.Visible = True
          Exit Do
        Catch ex As Exception
          app = Nothing
        End Try
        If stw.ElapsedMilliseconds >= iTimeOutMS Then
          MelneNor.MyMsgBox.Show("Timeout by GetObject : '" & _Classname & "'!",
                               MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal,
                               My.Application.Info.AssemblyName)
          Exit Sub
        Else
          System.Threading.Thread.Sleep(500)
        End If
      Loop
      stw.Stop()

      stw.Start()
      ' Documents are only touched after the application reports IsReady.
      Do While Not app.IsReady
        If stw.ElapsedMilliseconds >= iTimeOutMS Then
          MelneNor.MyMsgBox.Show("Timeout by App Ready : '" & _Classname & "'!",
                               MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal,
                               My.Application.Info.AssemblyName)
          Exit Sub
        Else
          System.Threading.Thread.Sleep(500)
        End If
      Loop
      stw.Stop()
    Catch ex As System.Exception
      Throw
    End Try
  End Sub ' GetAppFromPrg
#End Region ' Main
#Region "document"
  Private Shared Sub AppActivate2(ByRef app As Object)
    app.visible = True
    AppActivate(app.Name)
    MelneNor.WinApi.ActivateWindow(app.MainWindow)
  End Sub ' AppActivate2
  Private Shared Function GetDoc(ByRef app As Object, ByVal file As String) As Object
    Try
      Dim doc As Object = Nothing
      For Each doc In app.documents
        ' Paths are compared case-insensitively. The first match is returned, and Nothing when no
        ' document matches.
        If doc.FullName.tolower = file.ToLower Then
          Return doc
        End If
      Next
      Return Nothing
    Catch ex As System.Exception
      Throw
    End Try
  End Function ' GetDoc
#End Region ' document
#Region "Properties"
  Private Shared Sub PropertySet(ByRef doc As Object)
    Try
      Dim dr As DataRow = clsMain.GetDr()
      If dr Is Nothing Then Exit Sub
      For Each prp As Object In doc.Elements
        Const skey As String = "$CAMMAN_NCDATA_"
        If IsNothing(prp.Name) Then Continue For
        ' The prefix test ignores case, and the rest of the original name selects the column. For
        ' example, $CAMMAN_NCDATA_Material reads column Material; names without a matching column
        ' are skipped.
        If prp.Name.ToUpper.StartsWith(skey) Then
          Dim name As String = prp.Name.Substring(skey.Length)
          If dr.Table.Columns.Contains(name) Then
            Dim value As String = dr(name).ToString
            Dim oldvalue As String = doc.GetProperty(prp.Name)
            ' The property is written only when its text differs from the row value.
            If value <> oldvalue Then doc.SetProperty(prp.Name, value)
          End If
        End If
      Next
    Catch ex As System.Exception
      Throw
    End Try
  End Sub ' PropertySet
#End Region ' Properties
End Class ' clsTopSolid
