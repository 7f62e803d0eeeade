' Copied SolidWorks parts, assemblies and drawings, and copied SolidCAM .prz projects, are
' relinked after being written to new paths, and custom properties are written into SolidWorks
' documents. SwDocCopy2 reads the shared list of source and destination pairs and connects to
' SolidWorks. It then rewrites references inside the copied assemblies and drawings so they point
' at the copied files. Next, it opens each source project in SolidCAM and saves it under its new
' path, and when _cRef is set it points the project at the copied model. The property helpers turn
' .NET values into SolidWorks custom property types and text, and write a property only when its
' type or value differs.
Imports System.IO
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic.ApplicationServices
Imports Gic
Imports Gic.CtlPropertyGrid
Imports Gic.Resources
Imports Gic.Settings
Imports Gic.Settings.Iface
Imports Gic.Plugin.Iface
Imports Gic.Settings.LocalizedProperty

Partial Public Class PluginMSolidCam

  '#########################################
  ' Link to SolidCam
  '#########################################

  '#########################################
  ' Link to SolidWorks
  '#########################################

  Private Shared Sub SwDocCopy2()
    Try
      ' Each entry of _lstCamFilesCopy is a pair whose item 0 is the source path and item 1 the
      ' copy's path. Entries are split by source extension, case-insensitively, and entries with
      ' any other extension are ignored.
      Dim lstAsm As New List(Of List(Of String))
      Dim lstDwg As New List(Of List(Of String))
      Dim lstPrt As New List(Of List(Of String))
      Dim lstPrz As New List(Of List(Of String))

      For Each itm In _lstCamFilesCopy
        If itm.Item(0).EndsWith(".sldasm", StringComparison.CurrentCultureIgnoreCase) Then
          lstAsm.Add(itm)
        ElseIf itm.Item(0).EndsWith(".slddrw", StringComparison.CurrentCultureIgnoreCase) Then
          lstDwg.Add(itm)
        ElseIf itm.Item(0).EndsWith(".sldprt", StringComparison.CurrentCultureIgnoreCase) Then
          lstPrt.Add(itm)
        ElseIf itm.Item(0).EndsWith(".prz", StringComparison.CurrentCultureIgnoreCase) Then
          lstPrz.Add(itm)
        End If
      Next
      ' With nothing to relink, the method returns before SolidWorks is contacted.
      If lstAsm.Count = 0 And lstDwg.Count = 0 And lstPrt.Count = 0 And lstPrz.Count = 0 Then
        Exit Sub
      End If

      Dim fnpModel As String = ""

      If GetSwApp() = False Then
        Exit Sub
      End If

      ' Brings the SolidWorks process to the foreground before any document is touched.
      AppActivate(_swApp.GetProcessID)
      '=== If SW minimized ===
      If _swApp.FrameState = 2 Then
        _swApp.FrameState = 1
      End If

      ' Parts are not relinked; each copied part only goes through SwDmSetProps.
      For Each itm In lstPrt
        fnpModel = itm.Item(1)
        SwDmSetProps(fnpModel)
      Next

      ' Keyed by the lowercased source assembly path, this holds the file names of referenced
      ' documents that were renamed in the copy. The SolidCAM step uses these names to delete
      ' stale files from the project's temporary folder.
      Dim dic As Dictionary(Of String, List(Of String)) = New Dictionary(Of String, List(Of String))
      For Each itm In lstAsm
        Dim lstPrz1 As New List(Of String)
        fnpModel = itm.Item(1)
        Dim RootDoc = True
        Dim ReadOnlyState = False
        Dim ReadConfigInfo = False
        ' Dependencies are read from the copied assembly (item 1), whose references still point at
        ' the original files, so they are looked up by their old paths.
        Dim lst As Object = _swApp.GetDocumentDependencies2(fnpModel, RootDoc, ReadOnlyState, ReadConfigInfo)
        ' The returned array alternates entries, and starting at index 1 with step 2 takes every
        ' second one, the referenced paths. For example, with 4 entries, indices 1 and 3 are read.
        For i As Integer = 1 To UBound(lst) Step 2
          Dim FnpOld1 As String = lst(i)
          Dim FnpNew1 As String = ""
          If FnpOld1.EndsWith(".sldasm", StringComparison.CurrentCultureIgnoreCase) = True Then
            For Each itm1 In lstAsm
              If itm1.Item(0).ToLower = FnpOld1.ToLower Then
                FnpNew1 = itm1.Item(1)
                Exit For
              End If
            Next
          ElseIf FnpOld1.EndsWith(".sldprt", StringComparison.CurrentCultureIgnoreCase) = True Then
            For Each itm1 In lstPrt
              If itm1.Item(0).ToLower = FnpOld1.ToLower Then
                FnpNew1 = itm1.Item(1)
                Exit For
              End If
            Next
          End If
          ' References with no copy in the list, and other file types, keep their old path.
          If FnpNew1.Length > 0 Then
            If _swApp.ReplaceReferencedDocument(fnpModel, FnpOld1, FnpNew1) Then
              '=== All Ok ===
              ' When the copy has a new file name, the old name is kept under the source assembly so
              ' the stale file of that name can later be removed from the project's temporary
              ' folder.
              If Path.GetFileName(FnpOld1).ToLower <> Path.GetFileName(FnpNew1).ToLower Then
                lstPrz1.Add(Path.GetFileName(FnpOld1))
              End If
            End If
          End If
        Next
        ' A source assembly listed twice makes Add throw, which ends the whole method in the Catch
        ' below.
        If lstPrz1.Count > 0 Then dic.Add(itm(0).ToLower, lstPrz1)
      Next

      ' Properties are set only after every assembly has been relinked.
      For Each itm In lstAsm
        fnpModel = itm.Item(1)
        SwDmSetProps(fnpModel)
      Next

      ' Drawings get the same relinking against the copied assemblies and parts, but renamed
      ' references are not recorded.
      For Each itm In lstDwg
        fnpModel = itm.Item(1)
        Dim RootDoc = True
        Dim ReadOnlyState = False
        Dim ReadConfigInfo = False
        Dim lst As Object = _swApp.GetDocumentDependencies2(fnpModel, RootDoc, ReadOnlyState, ReadConfigInfo)
        For i As Integer = 1 To UBound(lst) Step 2
          Dim FnpOld1 As String = lst(i)
          Dim FnpNew1 As String = ""
          If FnpOld1.EndsWith(".sldasm", StringComparison.CurrentCultureIgnoreCase) = True Then
            For Each itm1 In lstAsm
              If itm1.Item(0).ToLower = FnpOld1.ToLower Then
                FnpNew1 = itm1.Item(1)
                Exit For
              End If
            Next
          ElseIf FnpOld1.EndsWith(".sldprt", StringComparison.CurrentCultureIgnoreCase) = True Then
            For Each itm1 In lstPrt
              If itm1.Item(0).ToLower = FnpOld1.ToLower Then
                FnpNew1 = itm1.Item(1)
                Exit For
              End If
            Next
          End If
          If FnpNew1.Length > 0 Then
            If _swApp.ReplaceReferencedDocument(fnpModel, FnpOld1, FnpNew1) Then
              '=== All Ok ===
            End If
          End If
        Next
      Next

      For Each itm In lstDwg
        fnpModel = itm.Item(1)
        SwDmSetProps(fnpModel)
      Next

      ' SolidCAM is only contacted when projects were copied.
      If lstPrz.Count = 0 Then Exit Sub

      If GetScApp() = False Then
        Exit Sub
      End If

      Dim scFolder As String = GetSolidCamTemporaryFolder("SolidCAM")
      For Each itmPrz In lstPrz
        Dim fnpSrz As String = itmPrz(0)
        Dim fnpPrz As String = itmPrz(1)
        ' An existing file at the destination is removed before SaveAs writes the copy.
        If File.Exists(fnpPrz) Then File.Delete(fnpPrz)
        ' The source project is opened unless it is already the project open in SolidCAM, compared
        ' case-insensitively.
        If _scApp.Path Is Nothing = True Then
          _scApp.Open(fnpSrz, Nothing)
        Else
          If _scApp.Path.ToLower <> fnpSrz.ToLower Then
            _scApp.Open(fnpSrz, Nothing)
          End If
        End If
        _scApp.SaveAs(fnpPrz)
        If _cRef Then
          ' The project still names the source model, so that path is matched against item 0 of
          ' the assembly and part lists to find the copied model.
          Dim fnpSwModelSc As String = _scApp.ReferenceModel
          Dim fnpSwModel As String = ""
          If fnpSwModelSc.EndsWith(".sldasm", StringComparison.CurrentCultureIgnoreCase) = True Then
            For Each itm2 In lstAsm
              If itm2.Item(0).ToLower = fnpSwModelSc.ToLower Then
                fnpSwModel = itm2.Item(1)
                Exit For
              End If
            Next
          ElseIf fnpSwModelSc.EndsWith(".sldprt", StringComparison.CurrentCultureIgnoreCase) = True Then
            For Each itm2 In lstPrt
              If itm2.Item(0).ToLower = fnpSwModelSc.ToLower Then
                fnpSwModel = itm2.Item(1)
                Exit For
              End If
            Next
          End If
          If fnpSwModel.Length > 0 Then
            _scApp.ChangeReferenceModel(fnpSwModel)

            ' === Delete files of associated features ===
            If Directory.Exists(scFolder) Then
              RemoveNcFiles(scFolder, fnpPrz)
              If dic.ContainsKey(fnpSwModelSc.ToLower) Then
                For Each itmPrz1 As String In dic.Item(fnpSwModelSc.ToLower)
                  ' Stale files live in a subfolder named after the copied project without its
                  ' extension. For example, for Job1.prz and a recorded name A.sldprt, the path is
                  ' scFolder\Job1\A.sldprt.
                  itmPrz1 = Path.Combine(scFolder, Path.GetFileNameWithoutExtension(fnpPrz) & "\" & itmPrz1)
                  If File.Exists(itmPrz1) Then
                    File.Delete(itmPrz1)
                  End If
                Next
              End If
              ' The project's own assembly in that subfolder, such as scFolder\Job1\Job1.sldasm
              ' for Job1.prz, gets its properties set through SwDmSetProps2 when present.
              Dim fnpPrz1 = Path.Combine(scFolder, Path.GetFileNameWithoutExtension(fnpPrz) & "\" & Path.GetFileNameWithoutExtension(fnpPrz) & ".sldasm")
              If File.Exists(fnpPrz1) Then
                SwDmSetProps2(fnpPrz1)
              End If
            End If

          End If
        End If
        ' Each project is closed after it is saved and relinked.
        _scApp.Close()
      Next
    Catch ex As Exception
      ' Any failure shows the full exception and stops the remaining copies, while documents
      ' already relinked stay changed.
      MsgBox(ex.ToString, MsgBoxStyle.Critical + MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
    Finally
      ' Both COM references are released on every exit, including the early returns inside the
      ' Try.
      ReleaseScAppCOMReference()
      ReleaseSwAppCOMReference()
    End Try
  End Sub

  ''' <summary>
  ''' The codes are the custom property types of SwEnumFieldType; any other value type, Single or
  ''' Decimal included, gives swCustomInfoUnknow.
  ''' </summary>
  Private Shared Function swGetFieldType(ByVal value As Object) As Integer
    If TypeOf value Is Boolean Then
      Return SwEnumFieldType.swCustomInfoYesOrNo
    ElseIf TypeOf value Is DateTime Then
      Return SwEnumFieldType.SwCustomInfoDate
    ElseIf TypeOf value Is Short OrElse TypeOf value Is Integer OrElse TypeOf value Is Long OrElse TypeOf value Is Double Then
      Return SwEnumFieldType.swCustomInfoNumber
    ElseIf TypeOf value Is String Then
      Return SwEnumFieldType.swCustomInfoText
    Else
      Return SwEnumFieldType.swCustomInfoUnknow
    End If
  End Function

  Private Shared Function swGetFieldValue(ByVal value As Object) As String
    ' Dates use the current culture's short date pattern. Numbers get the culture's decimal
    ' separator replaced by a point, so 2,5 in a comma culture is stored as 2.5.
    If TypeOf value Is Boolean Then
      Return value.ToString
    ElseIf TypeOf value Is DateTime Then
      Return CDate(value).ToString("d")
    ElseIf TypeOf value Is Short OrElse TypeOf value Is Integer OrElse TypeOf value Is Long OrElse TypeOf value Is Double Then
      Return value.ToString.Replace(GetDecimalSeparator, ".")
    Else
      Return value.ToString
    End If
  End Function

  ''' <summary>
  ''' Applies each entry of GetDicProps to the document. A missing or empty dictionary changes
  ''' nothing, and an error shows a message and skips the remaining entries.
  ''' </summary>
  Private Shared Sub SwSetProps(ByRef swModelDoc2 As Object)
    Try
      Dim dic As IDictionary(Of String, Object) = GetDicProps()
      If IsNothing(dic) = True Then Exit Sub
      If dic.Count = 0 Then Exit Sub

      For Each itm In dic
        SwSetPropItem(swModelDoc2, itm.Key, itm.Value)
      Next
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical + MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
    End Try
  End Sub

  Private Shared Sub SwSetPropItem(ByRef swModelDoc2 As Object, ByVal name As String, ByVal value As Object)
    ' An empty configuration name addresses the document-level custom properties rather than one
    ' configuration.
    Dim config As String = ""
    Dim val As String
    Try
      val = swModelDoc2.GetCustomInfoValue(config, name)
#Disable Warning BC42016 ' Conversion from 'Object' to '<type>' might be an error
      ' A Nothing value deletes the property.
      If IsNothing(value) = True Then
        swModelDoc2.DeleteCustomInfo2(config, name)
      ElseIf swModelDoc2.GetCustomInfoType3(config, name) = swGetFieldType(value) Then
        ' Numbers are compared as values: the stored point is turned back into the local
        ' separator, so stored 2.50 and a new 2.5 count as equal and nothing is written.
        If swGetFieldType(value) = SwEnumFieldType.swCustomInfoNumber Then
          If CDbl(val.Replace(".", GetDecimalSeparator())) <> CDbl(value) Then
            swModelDoc2.CustomInfo2(config, name) = swGetFieldValue(value)
          End If
        Else
          If val <> swGetFieldValue(value) Then
            swModelDoc2.CustomInfo2(config, name) = swGetFieldValue(value)
          End If
        End If
      Else
        ' When the stored type differs, the property is deleted and added again with the new type
        ' and text.
        swModelDoc2.DeleteCustomInfo2(config, name)
        swModelDoc2.AddCustomInfo3(config, name, swGetFieldType(value), swGetFieldValue(value))
      End If
    Catch
      ' Any failure above, such as a read error or a stored number that CDbl cannot parse, falls
      ' back to adding the property.
      If IsNothing(value) = False Then
        swModelDoc2.AddCustomInfo3(config, name, swGetFieldType(value), swGetFieldValue(value))
      End If
    End Try
  End Sub

  Private Shared Function swGetExtensionFromTemplate(ByVal fnp As String) As String
    ' Template extensions map to document extensions, and any other extension comes back
    ' lowercased, so .SLDPRT gives .sldprt.
    Dim ext As String = Path.GetExtension(fnp).ToLower
    Select Case ext
      Case ".asmdot" : Return ".sldasm"
      Case ".drwdot" : Return ".slddrw"
      Case ".prtdot" : Return ".sldprt"
      Case Else
        Return ext
    End Select
  End Function

End Class
