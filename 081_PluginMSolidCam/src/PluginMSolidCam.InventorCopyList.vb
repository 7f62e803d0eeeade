' Copies the Inventor and SolidCAM files listed in _lstCamFilesCopy, where each entry holds a
' source path at index 0 and a target path at index 1, and repoints the copies at each other.
' Parts only get their properties set. Assemblies and then drawings are opened through the
' Apprentice server, have their references swapped from source to target paths, are saved in place
' and then get their properties set. SolidCAM projects are then resaved under their target names,
' optionally rebound to the copied model, and stale temporary files are removed. IvSetProps and
' IvSetPropItem write the values from GetDicProps into a document's user-defined property set.
#Region "Option / Includes"

Option Explicit On
Option Strict Off
Option Infer Off


Imports System.Drawing
Imports System.IO
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports MelneNor.GenericTools
Imports MelneNor.GenericTools.CloseProgramTools
Imports MelneNor.GenericTools.TypeTools
Imports MelneNor.MelneNorEnums.MasterTypeEnums
Imports MelneNor.GicSoft.SystemIo
Imports MelneNor.GicSoft.Windows.Forms.Controls
Imports GicSettings
Imports GicUpdate
Imports Infragistics.Win.UltraWinGrid
Imports PluginMIface
#End Region

Partial Public Class PluginMSolidCam
#Region "Members"
#End Region

#Region "SolidCam Temporary Copy Members, used in IvDocCopy"


#End Region

#Region "SolidCam Temporary Copy Functions"

  ''' <summary>
  ''' Runs the whole copy-and-relink pass. The files at the target paths are expected to exist
  ''' already, because each one is opened and saved in place; COM objects are released in Finally
  ''' even on failure.
  ''' </summary>
  Private Shared Sub IvDocCopy2()
    Dim ivApprApp As Object = Nothing
    Try
      Dim iams As New List(Of List(Of String))
      Dim idws As New List(Of List(Of String))
      Dim ipts As New List(Of List(Of String))
      Dim przs As New List(Of List(Of String))
      Dim ivFileName As String
      Dim solidCamFolderTemp As String

      ' Entries are sorted by the extension of the source path, ignoring case; entries with any
      ' other extension are skipped.
      For Each lstIdx As List(Of String) In _lstCamFilesCopy

        If lstIdx(0).EndsWith(".iam", StringComparison.CurrentCultureIgnoreCase) Then
          iams.Add(lstIdx)
        ElseIf lstIdx(0).EndsWith(".idw", StringComparison.CurrentCultureIgnoreCase) Then
          idws.Add(lstIdx)
        ElseIf lstIdx(0).EndsWith(".ipt", StringComparison.CurrentCultureIgnoreCase) Then
          ipts.Add(lstIdx)
        ElseIf lstIdx(0).EndsWith(".prz", StringComparison.CurrentCultureIgnoreCase) Then
          przs.Add(lstIdx)
        End If
      Next

      ' With nothing to process, Inventor is never started or activated.
      If iams.Count = 0 And idws.Count = 0 And ipts.Count = 0 And przs.Count = 0 Then Exit Sub
      ivFileName = ""
      If Not GetIvApp() Then Exit Sub
      AppActivate(_ivApp.Caption)
      If _ivApp.WindowState = 32515 Then _ivApp.WindowState = 32514
      ' Parts come first and have no references rewired here, so only their properties are
      ' updated.
      For Each lstIdx As List(Of String) In ipts
        ivFileName = lstIdx(1)
        IvAsSetProps(ivFileName)
      Next
      '-------------------------------------------------------------[2]
      ' Iam Mod
      '-------------------------------------------------------------[1]

      ivApprApp = Activator.CreateInstance(Type.GetTypeFromProgID("Inventor.ApprenticeServer"))
      ' Keyed by the lowercased source assembly path, this holds the old file names of references
      ' whose name changed. The .prz step uses it to delete outdated files from the SolidCAM
      ' temporary folder.
      Dim dicIamNewFileNameIdx As New Dictionary(Of String, List(Of String))

      For Each lstIdx As List(Of String) In iams

        Dim lstNewIam As New List(Of String)
        ivFileName = lstIdx(1)
        Dim ivDocIam As Object = ivApprApp.Open(ivFileName)
        ' Each reference is looked up by its full source path, ignoring case, among the copied
        ' assemblies or parts; the first match supplies the new path. References to files not
        ' being copied keep their old path.
        For Each ivFileRef As Object In ivDocIam.File.ReferencedFileDescriptors
          Dim refFileName As String = ivFileRef.FullFileName
          Dim newFileName As String = ""
          If refFileName.EndsWith(".iam", StringComparison.CurrentCultureIgnoreCase) Then
            For Each lstIdxNewFileNames As List(Of String) In iams
              If lstIdxNewFileNames(0).ToLower = refFileName.ToLower Then
                newFileName = lstIdxNewFileNames(1)
                Exit For
              End If
            Next
          ElseIf refFileName.EndsWith(".ipt", StringComparison.CurrentCultureIgnoreCase) Then
            For Each lstIdxNewFileNames As List(Of String) In ipts
              If lstIdxNewFileNames(0).ToLower = refFileName.ToLower Then
                newFileName = lstIdxNewFileNames(1)
                Exit For
              End If
            Next
          End If
          If newFileName.Length > 0 Then
            ivFileRef.ReplaceReference(newFileName)
            ' Only renames are recorded. For example, C:\a\Bolt.ipt to D:\b\Bolt.ipt is skipped,
            ' but Bolt.ipt to Bolt_01.ipt stores "Bolt.ipt".
            If (Path.GetFileName(refFileName)).ToLower <> (Path.GetFileName(newFileName)).ToLower Then
              lstNewIam.Add(Path.GetFileName(refFileName))
            End If
          End If
        Next

        ' The document is saved under its own full name, so the changes overwrite the target file
        ' that was opened.
        ivApprApp.FileSaveAs.AddFileToSave(ivDocIam, ivDocIam.FullFileName)
        ivApprApp.FileSaveAs.ExecuteSave()
        ivDocIam.Close()

        If lstNewIam.Count > 0 Then
          ' Dictionary.Add throws if the same source assembly appears twice with renamed
          ' references. The outer Catch then stops the run.
          dicIamNewFileNameIdx.Add(lstIdx(0).ToLower, lstNewIam)
        End If
      Next
      '-------------------------------------------------------------[1]

      For Each lstIdx As List(Of String) In iams
        ivFileName = lstIdx(1)
        IvAsSetProps(ivFileName)
      Next


      For Each lstIdx As List(Of String) In idws
        ivFileName = lstIdx(1)
        '-------------------------------------------------------------[2]
        ' Idw Mod
        '-------------------------------------------------------------[1]
        Dim ivDocIdw As Object = ivApprApp.Open(ivFileName)
        ' Drawings use the same source-to-target lookup as assemblies, but renamed references are
        ' not recorded for them.
        For Each ivFileRef As Object In ivDocIdw.File.ReferencedFileDescriptors
          Dim refFileName As String = ivFileRef.FullFileName
          Dim newFileName As String = ""
          If refFileName.EndsWith(".iam", StringComparison.CurrentCultureIgnoreCase) Then
            For Each lstIdxNewFileNames As List(Of String) In iams
              If lstIdxNewFileNames(0).ToLower = refFileName.ToLower Then
                newFileName = lstIdxNewFileNames(1)
                Exit For
              End If
            Next
          ElseIf refFileName.EndsWith(".ipt", StringComparison.CurrentCultureIgnoreCase) Then
            For Each lstIdxNewFileNames As List(Of String) In ipts
              If lstIdxNewFileNames(0).ToLower = refFileName.ToLower Then
                newFileName = lstIdxNewFileNames(1)
                Exit For
              End If
            Next
          End If
          If newFileName.Length > 0 Then
            ivFileRef.ReplaceReference(newFileName)
          End If
        Next
        ivApprApp.FileSaveAs.AddFileToSave(ivDocIdw, ivDocIdw.FullFileName)
        ivApprApp.FileSaveAs.ExecuteSave()
        ivDocIdw.Close()
        '-------------------------------------------------------------[1]
      Next

      For Each lstIdx As List(Of String) In idws
        ivFileName = lstIdx(1)
        IvAsSetProps(ivFileName)
      Next

      ' SolidCAM is only started when at least one project needs copying.
      If przs.Count = 0 Then Exit Sub
      If Not GetScApp() Then Exit Sub
      solidCamFolderTemp = GetSolidCamTemporaryFolder("InventorCAM")
      For Each lstIdx As List(Of String) In przs
        Dim fileNameSource As String = lstIdx(0)
        Dim fileNameTarget As String = lstIdx(1)
        ' Any existing target is removed before SaveAs writes the project to that path.
        If File.Exists(fileNameTarget) Then File.Delete(fileNameTarget)
        ' The source is opened when no document path is reported or the open path differs,
        ' ignoring case. Otherwise the project already open in SolidCAM is reused.
        If _scApp.Path Is Nothing Then
          _scApp.Open(fileNameSource, Nothing)
        Else
          If _scApp.Path.ToLower <> fileNameSource.ToLower Then
            _scApp.Open(fileNameSource, Nothing)
          End If
        End If
        _scApp.SaveAs(fileNameTarget)
        ' Rebinding the project to the copied model happens only when _cRef is set.
        If _cRef Then
          Dim refModelName As String = _scApp.ReferenceModel
          Dim newRefModelName As String = ""
          If refModelName.EndsWith(".iam", StringComparison.CurrentCultureIgnoreCase) Then
            For Each lstIdxNewFileNames As List(Of String) In iams
              If lstIdxNewFileNames(0).ToLower = refModelName.ToLower Then
                newRefModelName = lstIdxNewFileNames(1)
                Exit For
              End If
            Next
          ElseIf refModelName.EndsWith(".ipt", StringComparison.CurrentCultureIgnoreCase) Then
            For Each lstIdxNewFileNames As List(Of String) In ipts
              If lstIdxNewFileNames(0).ToLower = refModelName.ToLower Then
                newRefModelName = lstIdxNewFileNames(1)
                Exit For
              End If
            Next
          End If
          If newRefModelName.Length > 0 Then
            _scApp.ChangeReferenceModel(newRefModelName)
            ' Cleanup works inside a subfolder of the temporary folder named after the target
            ' project without its extension.
            If Directory.Exists(solidCamFolderTemp) Then
              RemoveNcFiles(solidCamFolderTemp, fileNameTarget)

              If dicIamNewFileNameIdx.ContainsKey(refModelName.ToLower) Then
                For Each strFileName As String In dicIamNewFileNameIdx.Item(refModelName.ToLower)
                  ' For example, a temporary folder T, target D:\x\Job1.prz and recorded name
                  ' Bolt.ipt give T\Job1\Bolt.ipt.
                  strFileName = Path.Combine(solidCamFolderTemp, Path.GetFileNameWithoutExtension(fileNameTarget) & "\" & strFileName)
                  If File.Exists(strFileName) Then
                    File.Delete(strFileName)
                  End If
                Next


              End If
              ' For the same example, this gives T\Job1\Job1.iam, which gets its properties set
              ' when it exists.
              Dim fileNameIam As String = Path.Combine(solidCamFolderTemp, Path.GetFileNameWithoutExtension(fileNameTarget) & "\" & Path.GetFileNameWithoutExtension(fileNameTarget) & ".iam")
              If File.Exists(fileNameIam) Then
                IvAsSetProps2(fileNameIam)
              End If
            End If
          End If
        End If
        ' Each project is closed after its reference step, so the next loop pass opens its own
        ' source.
        _scApp.Close()
      Next
    Catch ex As Exception
      ' Any exception ends the remaining work and is shown in a system-modal message box.
      MsgBox(ex.ToString, MsgBoxStyle.SystemModal Or MsgBoxStyle.Critical, My.Application.Info.AssemblyName)
    Finally
      ' The Apprentice server is closed and fully released before the SolidCAM and Inventor
      ' references are released.
      If ivApprApp IsNot Nothing Then
        ivApprApp.Close()
        Marshal.FinalReleaseComObject(ivApprApp)
      End If
      ReleaseScAppCOMReference()
      ReleaseIvAppCOMReference()
    End Try
  End Sub

#End Region

#Region "SolidCam Temporary Copy Properties Set Functions"


  ''' <summary>
  ''' Writes every entry from GetDicProps into the document's "User Defined Properties" set. A
  ''' missing or empty dictionary changes nothing, and errors are shown rather than rethrown.
  ''' </summary>
  Private Shared Sub IvSetProps(ByRef ivDoc As Object)
    Try
      Dim ivPSetDefault As Object = ivDoc.PropertySets("User Defined Properties")
      Dim dicUserProps As IDictionary(Of String, Object) = GetDicProps()
      If IsNothing(dicUserProps) Then Exit Sub
      If dicUserProps.Count = 0 Then Exit Sub

      For Each item As KeyValuePair(Of String, Object) In dicUserProps
        IvSetPropItem(ivPSetDefault, item.Key, item.Value)
      Next
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.SystemModal Or MsgBoxStyle.Critical, My.Application.Info.AssemblyName)
    End Try
  End Sub

  ''' <summary>
  ''' Keeps one user property in step with value. Nothing deletes it. A value of the same runtime
  ''' type updates it only when its text differs. A different type deletes it and adds it again.
  ''' </summary>
  Private Shared Sub IvSetPropItem(ByRef ivPSet As Object, ByVal name As String, value As Object)
    Dim ivIn As Object = Nothing
    Try
      ' Item throws when the property does not exist; the Catch then adds it, unless value is
      ' Nothing.
      ivIn = ivPSet.Item(name)
      If IsNothing(value) Then
        ivIn.Delete()
      ElseIf ivIn.Value.GetType Is value.GetType Then
        ' Comparing text avoids writing a value that is already equal.
        If ivIn.Value.ToString <> value.ToString Then
          ivIn.Value = value
        End If
      Else
        ivIn.Delete()
        ivAddPropItemValue(ivPSet, name, value)
      End If
    Catch
      ' This also runs when Delete or the assignment above fails, so an add is attempted for any
      ' error with a non-Nothing value.
      If Not IsNothing(value) Then ivAddPropItemValue(ivPSet, name, value)
    End Try
  End Sub

#End Region

End Class
