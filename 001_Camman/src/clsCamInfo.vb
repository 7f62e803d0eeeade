' Exports the rows selected in a grid, optionally with their CAM files and machine rows, to an XML
' file whose path is taken from a command-line style string. Write only runs when that string
' names CamInfo.xml; GetCamInfo pulls the full path out of it, and the switches /Files and
' /Machine decide which extra elements are written. Under the root element come four settings
' elements, then for each row an NcData element followed by its optional NcFile and NcMachine
' siblings.
Imports MelneNor
Imports JalleLia
Imports System.Text
Imports infra = Infragistics.Win.UltraWinGrid
Imports System.IO
Imports System.Xml
Imports EvteVik
Imports EvteVik.EvteVik
Imports System.Text.RegularExpressions
Imports System.Data.OleDb
Imports MelneNorIniFile

Public Class clsCamInfo
  Public Shared Sub Write(ByVal sProgramCall As String, ByRef ug As infra.UltraGrid, ByVal lstSelFiles As List(Of String), ByVal cnnStr As String)
    Dim xmlTxtWrt As XmlTextWriter = Nothing
    Dim sCamInfoPathfile As String = ""
    Try
      'Format: $(Camman)\CamInfo.xml
      If sProgramCall.IndexOf("CamInfo.xml", StringComparison.CurrentCultureIgnoreCase) = -1 Then Exit Sub
      Dim lstMachines As New List(Of String)
      ' Example: a call of /Files "C:\Out\CamInfo.xml" yields C:\Out\CamInfo.xml; if no token
      ' names the file the export stops.
      sCamInfoPathfile = clsCamInfo.GetCamInfo(sProgramCall, "CamInfo.xml")
      If sCamInfoPathfile.Length = 0 Then Exit Sub
      ' Any previous file is removed so the writer starts from an empty file.
      If File.Exists(sCamInfoPathfile) Then FileDelete(sCamInfoPathfile, False)
      Dim ut8 As New UTF8Encoding()
      xmlTxtWrt = New XmlTextWriter(sCamInfoPathfile, ut8)
      xmlTxtWrt.Formatting = Formatting.Indented
      'Der XmlWriter nimmt automatisch noch den codierungstyp, hier UTF-8 (somit keine sonderzeichen fehler wenn Dateiname Grossklammern hat)
      xmlTxtWrt.WriteStartDocument()

      xmlTxtWrt.WriteStartElement("DocumentElement")
      'CfgFilename
      xmlTxtWrt.WriteStartElement("Cfg")
      xmlTxtWrt.WriteString(AllUserSettingsFile)
      xmlTxtWrt.WriteEndElement()
      'Mdb File
      xmlTxtWrt.WriteStartElement("Mdb")
      ' The Mdb element holds the connection string as passed in, not just a file name.
      xmlTxtWrt.WriteString(cnnStr)
      xmlTxtWrt.WriteEndElement()
      'ResourceFilename
      xmlTxtWrt.WriteStartElement("ResourceFile")
      xmlTxtWrt.WriteString(clsGlobal.GetResourceBaseName)
      xmlTxtWrt.WriteEndElement()
      'ResLayFieldsFile
      xmlTxtWrt.WriteStartElement("ResLayFieldsFile")
      xmlTxtWrt.WriteString(GetFileLayCols)
      xmlTxtWrt.WriteEndElement()


      Dim ugSelRows() As infra.UltraGridRow
      ' Selected rows are sorted first so the output follows grid order; with no selection only
      ' the active row is exported.
      If ug.Selected.Rows.Count > 0 Then
        ug.Selected.Rows.Sort()
        ReDim ugSelRows(ug.Selected.Rows.Count - 1)
        ug.Selected.Rows.CopyTo(ugSelRows, 0)
      Else
        ReDim ugSelRows(0)
        ugSelRows(0) = ug.ActiveRow
      End If
      For Each dr As infra.UltraGridRow In ugSelRows
        'NcData: Schleife ueber Tabelle NcData->Start
        xmlTxtWrt.WriteStartElement("NcData")
        Dim drv As System.Data.DataRow = CType(dr.ListObject, System.Data.DataRowView).Row
        With drv
          For Each col As DataColumn In .Table.Columns
            xmlTxtWrt.WriteStartElement(col.ColumnName)
            ' Each column becomes a child element named after the column, holding the value's
            ' text; a DBNull value gives an empty element.
            xmlTxtWrt.WriteString(drv(col.ColumnName).ToString())
            xmlTxtWrt.WriteEndElement()
          Next
        End With
        'NcData: Schleife ueber Tabelle NcData->End
        xmlTxtWrt.WriteEndElement()
        'NcFiles: Schleife ueber Tabelle NcFiles->Start
        If sProgramCall.IndexOf("/Files", StringComparison.CurrentCultureIgnoreCase) > -1 Then
          ' NcFile elements are written after NcData is closed, as siblings under the root; the
          ' parent machine row comes through the FK_NcData_Machine relation.
          Dim pdrv As System.Data.DataRow = drv.GetParentRow("FK_NcData_Machine")
          Dim camData As New JalleLia.CamData(clsGlobal.Country, drv, pdrv)
          Dim camFiles As New CamFiles(camData, clsGlobal.Depth, clsGlobal.FileSearchMode)
          For Each camFile As KeyValuePair(Of String, JalleLia.CamFile) In camFiles.dicFile
            xmlTxtWrt.WriteStartElement("NcFile")
            xmlTxtWrt.WriteStartElement("FileName")
            ' FileName repeats the row's file name for every file found; FullFile and FullFileDat
            ' differ per file.
            xmlTxtWrt.WriteString(camData.Filename)
            xmlTxtWrt.WriteEndElement()
            xmlTxtWrt.WriteStartElement("FullFile")
            xmlTxtWrt.WriteString(camFile.Value.FullName)
            xmlTxtWrt.WriteEndElement()
            xmlTxtWrt.WriteStartElement("FileType")
            xmlTxtWrt.WriteString(CStr(camFile.Value.FileType))
            xmlTxtWrt.WriteEndElement()
            xmlTxtWrt.WriteStartElement("FullFileDat")
            xmlTxtWrt.WriteString(camFile.Value.DatFullName)
            xmlTxtWrt.WriteEndElement()
            xmlTxtWrt.WriteStartElement("IsCurrent")
            If camFile.Value.IsCurrent Then
              ' Flags use -1 for true and 0 for false.
              xmlTxtWrt.WriteString(CStr(-1))
            Else
              xmlTxtWrt.WriteString("0")
            End If
            xmlTxtWrt.WriteEndElement()
            xmlTxtWrt.WriteStartElement("IsSelected")
            ' Without a selection list every file is written as not selected; matching against the
            ' list ignores case.
            If lstSelFiles Is Nothing Then
              xmlTxtWrt.WriteString("0")
            ElseIf lstSelFiles.Contains(camFile.Value.FullName, StringComparer.CurrentCultureIgnoreCase) Then
              xmlTxtWrt.WriteString(CStr(-1))
            Else
              xmlTxtWrt.WriteString("0")
            End If
            xmlTxtWrt.WriteEndElement()
            xmlTxtWrt.WriteEndElement()
          Next
        End If
        'NcFiles: Schleife ueber Tabelle NcFiles->End
        If sProgramCall.IndexOf("/Machine", StringComparison.CurrentCultureIgnoreCase) > -1 Then
          Dim parDrv As System.Data.DataRow = drv.GetParentRow("FK_NcData_Machine")
          If Not parDrv Is Nothing Then
            Dim strMachine As String = parDrv("Machine")
            'Machine nur einmal ausgeben, auch wenn mehrere ausgaewaehlt:
            If Not lstMachines.Contains(strMachine, StringComparer.CurrentCultureIgnoreCase) Then
              lstMachines.Add(strMachine)
              xmlTxtWrt.WriteStartElement("NcMachine")
              For Each col As DataColumn In parDrv.Table.Columns
                xmlTxtWrt.WriteStartElement(col.ColumnName)
                xmlTxtWrt.WriteString(parDrv(col.ColumnName).ToString())
                xmlTxtWrt.WriteEndElement()
              Next
              xmlTxtWrt.WriteEndElement()
            End If
          End If
        End If
      Next

      xmlTxtWrt.WriteEndElement()
      xmlTxtWrt.WriteEndDocument()
      xmlTxtWrt.Flush()
      xmlTxtWrt.Close()

    Catch ex As Exception
      ' On failure the partly written file is closed and deleted so no truncated XML is left
      ' behind.
      If xmlTxtWrt IsNot Nothing Then
        xmlTxtWrt.Close()
        If File.Exists(sCamInfoPathfile) Then FileDelete(sCamInfoPathfile, False)
      End If
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try

  End Sub

  Public Shared Function GetCamInfo(ByVal strVal As String, sCamInfoXmlFilename As String) As String
    ' The pattern yields either a whole double-quoted string or a run of non-space, non-quote
    ' characters, so quoted paths with spaces stay one token.
    Dim rgx As New Regex("""([^""]+)""|\s*([^""\s]+)")
    Dim mc As MatchCollection = rgx.Matches(strVal)
    Dim s As String = ""
    For Each m As Match In mc
      s = m.ToString().Replace("""", "").Trim()
      ' The first token containing the file name, ignoring case, wins; e.g. /Files "C:\My
      ' Dir\CamInfo.xml" /Machine returns C:\My Dir\CamInfo.xml once the quotes are stripped.
      If s.Length > 0 AndAlso s.IndexOf(sCamInfoXmlFilename, StringComparison.CurrentCultureIgnoreCase) > -1 Then
        Return s
      End If
    Next
    Return ""
  End Function

End Class
