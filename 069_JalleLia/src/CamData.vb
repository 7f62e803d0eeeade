' Wraps one CAM data record (a DataRow) together with its machine row, an optional machine-local
' row and the machine's job, NC and option subdirectory rows, and derives from them the concrete
' directories and file names for that record. The constructors find these rows through the DataSet
' relations and then call Init, which resolves the base, job, NC, option and export paths once and
' caches them in fields that later members only read. Placeholders of the form $(Name) are
' resolved by the ReplaceParams family: ReplaceParamsDir and ReplaceParamsDirSub for paths,
' ReplaceParams for general texts, and ReplaceParamsDb for column values of the record and machine
' rows. GetVal and GetValStr search the three rows in differing orders, and WriteDataFileInfo,
' GetDicXmlAttrs and GetDs export the rows plus the resolved paths as a sectioned key=value text
' file, a dictionary or a fresh DataSet.
Imports EvteVik.EvteVik
Imports MelneNor.Text
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Text

''' <summary>
''' Instances are filled once by a constructor; no member recomputes the cached paths afterwards, so
''' a changed record needs a new instance.
''' </summary>
Public Class CamData

#Region "Felder"
  ''' <summary>
  ''' Filename column as stored, while _Filename is the name actually used for paths and
  ''' placeholders.
  ''' </summary>
  Private _FilenameOrg As String
  Private _Filename As String
  ''' <summary>
  ''' Bit mask from the machine's DirectoryType column, tested against EnumCamDirType.dirAll and the
  ''' dirJob, dirNc and dirOpt bits to decide which paths get a per-file $(Filename) folder
  ''' appended.
  ''' </summary>
  Private _DirType As Integer
  ''' <summary>
  ''' Base folder after the optional $(Filename) step but without the machine set; subdirectory
  ''' entries are combined with this, not with _DirJob.
  ''' </summary>
  Private _DirJobBase As String
  Private _DirNcBase As String
  Private _MachineSet As String
  ''' <summary>
  ''' Base plus the MachineSet folder when MachineSet is non-blank, otherwise equal to the base.
  ''' </summary>
  Private _DirJob As String
  Private _DirNc As String
  Private _DirOpt As String
  Private _DirNcExport As String
  Private _DirExport As String
  Private _CamDataType As enumCamDataType
  Private _Country As String

  ''' <summary>
  ''' Resolved subdirectory paths built by Init from the Dir column of the matching subset rows,
  ''' de-duplicated without regard to case.
  ''' </summary>
  Private _lstDirSubJob As New List(Of String)
  Private _lstDirSubNc As New List(Of String)
  Private _lstDirSubOpt As New List(Of String)

  ' Komplett-DataRows
  Private _drD As DataRow = Nothing
  ''' <summary>
  ''' Machine row: parent of the record via the relation to the table named Machine, or supplied
  ''' directly by the second constructor.
  ''' </summary>
  Private _drM As DataRow = Nothing
  ''' <summary>
  ''' First child of the machine row through the MachineLocal relation, if any; GetVal consults it
  ''' first, GetValStr only when its value is non-empty.
  ''' </summary>
  Private _drML As DataRow = Nothing

  ' "SubSet"-DataRows
  Private _drsDirJob As DataRow() = Nothing
  ''' <summary>
  ''' Child rows of the machine via the MachineDirJob, MachineDirNc and MachineDirOpt relations;
  ''' each row's Dir column supplies one subdirectory template.
  ''' </summary>
  Private _drsDirNc As DataRow() = Nothing
  Private _drsDirOpt As DataRow() = Nothing
#End Region

  ''' <summary>
  ''' Returns the list instance itself, so changes made by a caller are seen by this object and by
  ''' shallow clones.
  ''' </summary>
  Public ReadOnly Property LstDirSubJob() As List(Of String)
    Get
      Return _lstDirSubJob
    End Get
  End Property

  Public ReadOnly Property LstDirSubNc() As List(Of String)
    Get
      Return _lstDirSubNc
    End Get
  End Property

  Public ReadOnly Property LstDirSubOpt() As List(Of String)
    Get
      Return _lstDirSubOpt
    End Get
  End Property

  ''' <summary>
  ''' Neuen Datensatz als DataRow neu anlegen und an die dt CamData übergeben
  ''' </summary>
  ''' <param name="strCountry">Sprache</param>
  ''' <param name="drD">DataRow</param>
  ''' <remarks>
  ''' </remarks>
  Public Sub New(ByVal strCountry As String, ByRef drD As DataRow)
    ' Finds the machine row through the parent relation matched by table name, then the local and
    ' directory child rows, and only then calls Init, which needs _drM and the three subset
    ' arrays.
    Try
      _Country = strCountry
      ' Without a record the object stays empty: Init is not run, HasValue returns False and the
      ' path fields keep Nothing.
      If drD Is Nothing Then
        Exit Sub
      End If
      _drD = drD
      _drM = _drD.GetParentRow(GetTableRelParent(_drD.Table, "Machine"))
      ' A record whose machine is not (yet) in MACHINE has no folders either: it stays unset like one without a record.
      If _drM Is Nothing Then Exit Sub
      ' Only the first MachineLocal child is used; further ones are ignored.
      Dim dr_r() = _drM.GetChildRows(GetTableRelChild(_drM.Table, "MachineLocal"))
      If dr_r.Length > 0 Then
        _drML = dr_r(0)
      End If

      ' Zielverzeichnisse eintragen
      ' Sollen die Verzeichnisse an der Dt.Set-Einstellung festhalten, dann nimmt man "Globale Verzeichnisse"
      _drsDirJob = _drM.GetChildRows(GetTableRelChild(_drM.Table, "MachineDirJob"))
      _drsDirNc = _drM.GetChildRows(GetTableRelChild(_drM.Table, "MachineDirNc"))
      _drsDirOpt = _drM.GetChildRows(GetTableRelChild(_drM.Table, "MachineDirOpt"))

      Init()
    Catch ex As Exception
      ' Errors are shown to the user instead of being raised, so a failing lookup yields a partly
      ' filled object rather than an exception.
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>
  ''' Neuen Datensatz als DataRow neu anlegen und an die dt CamData übergeben
  ''' </summary>
  ''' <param name="strCountry">Sprache</param>
  ''' <param name="drD">DataRow</param>
  ''' <param name="drM">DataRow der Maschine, für die die Vorlage erzeugt wurde</param>
  ''' <remarks>
  ''' </remarks>
  Public Sub New(ByVal strCountry As String, ByRef drD As DataRow, ByRef drM As DataRow)
    ' Takes the machine row from the caller instead of following the record's parent relation, so
    ' the record is resolved against that machine; the remaining steps mirror the first
    ' constructor.
    Try
      _Country = strCountry
      _drD = drD
      _drM = drM
      Dim dr_r() = _drM.GetChildRows(GetTableRelChild(_drM.Table, "MachineLocal"))
      If dr_r.Length > 0 Then
        _drML = dr_r(0)
      End If

      ' Zielverzeichnisse eintragen
      ' Sollen die Verzeichnisse an der Dt.Set-Einstellung festhalten, dann nimmt man "Globale Verzeichnisse"
      _drsDirJob = _drM.GetChildRows(GetTableRelChild(_drM.Table, "MachineDirJob"))
      _drsDirNc = _drM.GetChildRows(GetTableRelChild(_drM.Table, "MachineDirNc"))
      _drsDirOpt = _drM.GetChildRows(GetTableRelChild(_drM.Table, "MachineDirOpt"))

      Init()
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try

  End Sub

  ''' <summary>
  ''' Returns the name of the first parent relation whose parent table matches tableName ignoring
  ''' case, or Nothing when none matches; e.g. "Machine" finds a relation to a table named MACHINE.
  ''' </summary>
  Private Function GetTableRelParent(ByRef dt As DataTable, ByVal tableName As String) As String
    For Each dr As DataRelation In dt.ParentRelations
      If dr.ParentTable.TableName.ToLower = tableName.ToLower Then
        Return dr.RelationName
      End If
    Next
    Return Nothing
  End Function

  ''' <summary>
  ''' Same search over ChildRelations, matched on the child table name.
  ''' </summary>
  Private Function GetTableRelChild(ByRef dt As DataTable, ByVal tableName As String) As String
    For Each dr As DataRelation In dt.ChildRelations
      If dr.ChildTable.TableName.ToLower = tableName.ToLower Then
        Return dr.RelationName
      End If
    Next
    Return Nothing
  End Function

  ''' <summary>
  ''' Objekt initialisieren: Die Pfade und Unterverzeichnisse als Liste aufbauen
  ''' </summary>
  ''' <remarks>
  ''' </remarks>
  Private Sub Init()
    ' Order matters: the file name is set before any ReplaceParamsDir call because that call
    ' substitutes _Filename, and _DirJob/_DirNc are derived from the bases before those are
    ' resolved, so each string is resolved on its own.
    Try
      _FilenameOrg = NZ(_drD!Filename, "").ToString
      _Filename = NZ(_drD!Filename, "").ToString
      ' A null DataType counts as Prt; only Elc switches to the reference electrode name, falling
      ' back to the original name when ElecRefFilename is null.
      _CamDataType = NZ(_drD("DataType"), enumCamDataType.Prt)
      If _CamDataType = enumCamDataType.Elc Then
        _Filename = NZ(_drD!ElecRefFilename, _FilenameOrg).ToString
      End If
      _DirType = NZ(_drM!DirectoryType, 0)
      _DirJobBase = NZ(_drM!PepsDirectory, "").ToString
      _DirNcBase = NZ(_drM!NcDirectory, "").ToString
      ' An empty NC base inherits the raw job base, so NC paths follow the job folder tree unless
      ' a separate NC directory is set.
      If _DirNcBase.Length = 0 Then _DirNcBase = _DirJobBase
      _DirOpt = NZ(_drM!OptNcDirectory, "").ToString
      _DirNcExport = NZ(_drM!NcExportDirectory, "").ToString
      _DirExport = NZ(_drM!ExportDirectory, "").ToString

      ' The per-file folder is added when the type equals dirAll or has the dirJob bit; e.g. base
      ' D:\Jobs becomes D:\Jobs\$(Filename), the placeholder being resolved later by
      ' ReplaceParamsDir.
      If _DirJobBase.Length > 0 And (_DirType = EnumCamDirType.dirAll Or ((_DirType And EnumCamDirType.dirJob) = EnumCamDirType.dirJob)) Then
        _DirJobBase = PathCombine(_DirJobBase, "$(Filename)")
      End If
      If _DirNcBase.Length > 0 And (_DirType = EnumCamDirType.dirAll Or ((_DirType And EnumCamDirType.dirNc) = EnumCamDirType.dirNc)) Then
        _DirNcBase = PathCombine(_DirNcBase, "$(Filename)")
      End If

      _MachineSet = NZ(_drD!MachineSet, "").ToString.Trim
      _DirJob = _DirJobBase
      _DirNc = _DirNcBase
      ' A non-blank machine set adds one more level: D:\Jobs\$(Filename) with MachineSet M1 gives
      ' D:\Jobs\$(Filename)\M1 for _DirJob, while _DirJobBase keeps the shorter path.
      If _MachineSet.Length > 0 Then
        If _DirJobBase.Length > 0 Then
          _DirJob = PathCombine(_DirJobBase, _MachineSet)
        End If
        If _DirNcBase.Length > 0 Then
          _DirNc = PathCombine(_DirNcBase, _MachineSet)
        End If
      End If

      ' Besteht keine Gliederungstiefe, dann bleiben die Unterverzeichnisse unterdrückt
      If _DirJobBase.Length > 0 Then _DirJobBase = ReplaceParamsDir(_DirJobBase)
      If _DirNcBase.Length > 0 Then _DirNcBase = ReplaceParamsDir(_DirNcBase)

      ' Job subdirectories are built only when the job directory is set; an empty Dir value, or
      ' one that resolves to empty, is skipped.
      If _DirJob.Length > 0 Then
        _DirJob = ReplaceParamsDir(_DirJob)
        For Each dr In _drsDirJob
          Dim strDirSub As String = dr("Dir").ToString
          ' Templates without $( are taken literally; ReplaceParamsDirSub leaves out the
          ' drive-placeholder pass that ReplaceParamsDir performs.
          If strDirSub.IndexOf("$(", StringComparison.CurrentCultureIgnoreCase) > -1 Then
            strDirSub = ReplaceParamsDirSub(strDirSub)
          End If
          If strDirSub.Length > 0 Then
            ' Subdirectories hang below the resolved base, not below the machine-set folder; e.g.
            ' Dir value Mat under a base resolved to D:\Jobs\P100 gives D:\Jobs\P100\Mat even when
            ' _DirJob ends in \M1.
            strDirSub = PathCombine(_DirJobBase, strDirSub)
            ' The case-insensitive check keeps a single entry when two Dir rows resolve to the
            ' same path.
            If Not _lstDirSubJob.Contains(strDirSub, StringComparer.CurrentCultureIgnoreCase) Then
              _lstDirSubJob.Add(strDirSub)
            End If
          End If
        Next
      End If

      ' Same procedure for NC subdirectories, combined with _DirNcBase.
      If _DirNc.Length > 0 Then
        _DirNc = ReplaceParamsDir(_DirNc)
        For Each dr In _drsDirNc
          Dim strDirSub As String = dr("Dir").ToString
          If strDirSub.IndexOf("$(", StringComparison.CurrentCultureIgnoreCase) > -1 Then
            strDirSub = ReplaceParamsDirSub(strDirSub)
          End If
          If strDirSub.Length > 0 Then
            strDirSub = PathCombine(_DirNcBase, strDirSub)
            If Not _lstDirSubNc.Contains(strDirSub, StringComparer.CurrentCultureIgnoreCase) Then
              _lstDirSubNc.Add(strDirSub)
            End If
          End If
        Next
      End If

      If _DirOpt.Length > 0 Then
        _DirOpt = ReplaceParamsDir(_DirOpt)
        ' A value with neither a colon nor a double backslash anywhere is treated as relative and
        ' placed under the resolved NC directory, e.g. Opt with _DirNc D:\Nc\P100 gives
        ' D:\Nc\P100\Opt; absolute values instead get the $(Filename) folder when the type is
        ' dirAll or has the dirOpt bit.
        If _DirOpt.IndexOf(":", StringComparison.CurrentCultureIgnoreCase) = -1 And _DirOpt.IndexOf("\\", StringComparison.CurrentCultureIgnoreCase) = -1 Then
          _DirOpt = PathCombine(_DirNc, _DirOpt)
        ElseIf _DirOpt.Length > 0 And (_DirType = EnumCamDirType.dirAll Or ((_DirType And EnumCamDirType.dirOpt) = EnumCamDirType.dirOpt)) Then
          _DirOpt = PathCombine(_DirOpt, "$(Filename)")
          ' Resolved a second time because the appended $(Filename) was not present during the
          ' first pass.
          _DirOpt = ReplaceParamsDir(_DirOpt)
        End If
        ' Option subdirectories are combined with the final _DirOpt and, unlike job and NC ones,
        ' are not placeholder-resolved.
        For Each dr In _drsDirOpt
          Dim strDirSub As String = dr("Dir").ToString
          If strDirSub.Length > 0 Then
            strDirSub = PathCombine(_DirOpt, strDirSub)
            If Not _lstDirSubOpt.Contains(strDirSub, StringComparer.CurrentCultureIgnoreCase) Then
              _lstDirSubOpt.Add(strDirSub)
            End If
          End If
        Next
      End If

      ' Export directories get no $(Filename) or machine-set step, only placeholder resolution.
      If _DirNcExport.Length > 0 Then _DirNcExport = ReplaceParamsDir(_DirNcExport)
      If _DirExport.Length > 0 Then _DirExport = ReplaceParamsDir(_DirExport)
    Catch ex As Exception
      ' An error stops the remaining steps, leaving later fields at Nothing or at their unresolved
      ' values.
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

#Region "Properties"
  ''' <summary>
  ''' The rows are exposed as they are; writing to them does not refresh the cached paths.
  ''' </summary>
  Public ReadOnly Property drD() As DataRow
    Get
      Return _drD
    End Get
  End Property

  Public ReadOnly Property drM() As DataRow
    Get
      Return _drM
    End Get
  End Property

  Public ReadOnly Property drML() As DataRow
    Get
      Return _drML
    End Get
  End Property

  Public ReadOnly Property drsDirJob() As DataRow()
    Get
      Return _drsDirJob
    End Get
  End Property

  Public ReadOnly Property drsDirNc() As DataRow()
    Get
      Return _drsDirNc
    End Get
  End Property

  Public ReadOnly Property drsDirOpt() As DataRow()
    Get
      Return _drsDirOpt
    End Get
  End Property
#End Region

#Region "Funktionen/Subs"
  ''' <summary>
  ''' Maps only DBNull to the default; a Nothing value passes through unchanged, and the returned
  ''' Object keeps the column's own type.
  ''' </summary>
  Private Function NZ(ByVal Value As Object, ByVal DefaultValue As Object) As Object
    If IsDBNull(Value) Then
      Return DefaultValue
    Else
      Return Value
    End If
  End Function

  ''' <summary>
  ''' Properti als True-False ausweisen; damit kann über die Prop das Objekt auf Inhalt überprüft werden
  ''' </summary>
  ''' <value>existiert Datarow?</value>
  ''' <returns>existiert Datarow?</returns>
  ''' <remarks>Kann bei einigen ReadOnly-Prop verwendet werden, um zu prüfen, ob das Objekt Inhalt hat</remarks>
  Public ReadOnly Property HasValue() As Boolean
    Get
      ' True once a record row was supplied, even if the machine lookup or Init did not complete
      ' afterwards.
      Try
        If _drD IsNot Nothing Then
          Return True
        Else
          Return False
        End If
      Catch ex As Exception
        MsgBox(ex.ToString, MsgBoxStyle.Critical)
        Return False
      End Try
    End Get
  End Property

  ''' <summary>
  ''' Dateiname ausheben
  ''' </summary>
  ''' <param name="Name">Name der Spalte</param>
  ''' <returns>Dateiname</returns>
  ''' <remarks>
  ''' </remarks>
  Public Function GetFile(ByVal Name As String) As String
    ' Name is matched ignoring case against a fixed set of keys; an unknown key, or an empty job
    ' or NC directory, returns an empty string.
    Try
      Dim strFile As String = ""
      Dim strExt As String = ""

      If Name.ToLower = "FullFileJobWithoutExtension".ToLower Then
        ' Vollen Pfad und Namen ausgeben
        If _DirJob.Length > 0 Then
          strFile = Path.Combine(_DirJob, _Filename)
        End If

      ElseIf Name.ToLower = "FullFileJob".ToLower Then
        ' Vollen Pfad und Namen ausgeben
        If _DirJob.Length > 0 Then
          ' An empty extension leaves the name without a dot; e.g. _DirJob D:\Jobs\P100, _Filename
          ' P100 and extension ext give D:\Jobs\P100\P100.ext.
          strExt = GetValStr("PepsFileExtension")
          If strExt.Length = 0 Then
            strFile = Path.Combine(_DirJob, _Filename)
          Else
            strFile = Path.Combine(_DirJob, _Filename & "." & strExt)
          End If
        End If

      ElseIf Name.ToLower = "FullFileNcWithoutExtension".ToLower Then
        ' Vollen Pfad und Namen ausgeben
        If _DirNc.Length > 0 Then
          strFile = Path.Combine(_DirNc, _Filename)
        End If

      ElseIf Name.ToLower = "FullFileNc".ToLower Then
        ' Vollen Pfad und Namen ausgeben
        If _DirNc.Length > 0 Then
          strExt = GetValStr("NcFileExtension")
          If strExt.Length = 0 Then
            strFile = Path.Combine(_DirNc, _Filename)
          Else
            strFile = Path.Combine(_DirNc, _Filename & "." & strExt)
          End If
        End If

      ElseIf Name.ToLower = "FullFileJobBak".ToLower Then
        ' Vollen Pfad und Namen ausgeben
        If _DirJob.Length > 0 Then
          ' The backup file sits in the job directory and differs from the job file only by the
          ' PepsBakFileExtension value.
          strExt = GetValStr("PepsBakFileExtension")
          If strExt.Length = 0 Then
            strFile = Path.Combine(_DirJob, _Filename)
          Else
            strFile = Path.Combine(_DirJob, _Filename & "." & strExt)
          End If
        End If

      ElseIf Name.ToLower = "FullFileJobTpl".ToLower Then
        ' nur Teiledatenvorlage-Datei als Ganzes
        strFile = GetValStr("TemplateFile")
        ' The template path comes from the TemplateFile column found through GetValStr and is
        ' resolved like a directory, independent of _DirJob.
        strFile = ReplaceParamsDir(strFile)

      End If
      Return strFile
    Catch ex As Exception
      ' Errors show a message and return an empty string, the same value an unknown key gives.
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
      Return ""
    End Try
  End Function

  ''' <summary>
  ''' "FullFileOpt" aus FullFileNC basteln (Zertifikat-(Neutral)Datei)
  ''' </summary>
  ''' <param name="sFullFileNc">Ausgangsdatei (muss nicht existenz-geprüft sein)</param>
  ''' <returns>generierter Dateiname</returns>
  ''' <remarks>
  ''' </remarks>
  Public Function GetFullFileOpt(ByVal sFullFileNc As String) As String
    Try
      ' Keeps only the base name of the NC file and swaps in OptNcFileExtension; the folder is
      ' _DirOpt when set, otherwise the NC file's own folder, e.g. D:\Nc\P100.nc with empty
      ' _DirOpt and extension opt gives D:\Nc\P100.opt.
      Dim strFilename As String = Path.GetFileNameWithoutExtension(sFullFileNc)
      Dim strDirNc As String = Path.GetDirectoryName(sFullFileNc)
      Dim strExt As String = GetValStr("OptNcFileExtension")
      If _DirOpt.Length = 0 Then
        Return strDirNc & "\" & strFilename & "." & strExt
      Else
        Return _DirOpt & "\" & strFilename & "." & strExt
      End If
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
      Return ""
    End Try
  End Function

  ''' <summary>
  ''' Prüft, ob sich in der Textkonstante Programmparameter befinden. Wenn ja, 
  ''' werden sie mit den entsrpechenden Werten ersetzt.
  ''' </summary>
  ''' <param name="strVal"></param>
  ''' <param name="strFile"></param>
  ''' <param name="strActiveFile"></param>
  ''' <param name="lstSelFiles">Übergebene Datenbereiche, falls vorhanden (kann auch Nothing/null sein)</param>
  ''' <returns></returns>
  ''' <remarks>
  ''' </remarks>
  Public Function ReplaceParams(ByVal strVal As String, ByVal strFile As String, ByVal strActiveFile As String, ByVal lstSelFiles As List(Of String)) As String
    Try
      ' Blank or whitespace-only input is returned unchanged, without trimming.
      If strVal.Trim.Length = 0 Then Return strVal

      ' Each key is added once per call, so Add never meets a duplicate.
      Dim dic As New Dictionary(Of String, String)

      dic.Add("$(Country)", _Country)

      ' Without strFile the values come from this record's resolved paths; the drive placeholders
      ' are defined only when the matching base is non-empty.
      If strFile.Length = 0 Then
        dic.Add("$(FileName)", _Filename)
        dic.Add("$(FullFileJob)", GetFile("FullFileJob"))
        dic.Add("$(FullFileNc)", GetFile("FullFileNc"))
        If _DirJobBase.Length > 0 Then dic.Add("$(DriveJob)", Path.GetPathRoot(_DirJobBase))
        If _DirNcBase.Length > 0 Then dic.Add("$(DriveNc)", Path.GetPathRoot(_DirNcBase))
        dic.Add("$(DirJob)", _DirJob)
        dic.Add("$(DirNc)", _DirNc)
        dic.Add("$(DirOpt)", _DirOpt)
        dic.Add("$(ExtJob)", GetValStr("PepsFileExtension"))
        dic.Add("$(ExtNc)", GetValStr("NcFileExtension"))

      Else
        ' With strFile every file, drive and directory placeholder derives from that one path, so
        ' job and NC variants get identical values; e.g. D:\Nc\P100.nc gives FileName P100, DirNc
        ' D:\Nc and ExtNc nc.
        dic.Add("$(FileName)", Path.GetFileNameWithoutExtension(strFile))
        dic.Add("$(FullFileJob)", strFile)
        dic.Add("$(FullFileNc)", strFile)
        dic.Add("$(DriveJob)", Path.GetPathRoot(strFile))
        dic.Add("$(DriveNc)", Path.GetPathRoot(strFile))
        dic.Add("$(DirJob)", Path.GetDirectoryName(strFile))
        dic.Add("$(DirNc)", Path.GetDirectoryName(strFile))
        dic.Add("$(DirOpt)", Path.GetDirectoryName(strFile))
        dic.Add("$(ExtJob)", Path.GetExtension(strFile).Replace(".", ""))
        dic.Add("$(ExtNc)", Path.GetExtension(strFile).Replace(".", ""))
      End If

      ' Matching ignores case, so $(filename) and $(FileName) are both replaced.
      For Each strKey In dic.Keys
        strVal = Vb6Replace(strVal, strKey, dic.Item(strKey), 1, -1, StringComparison.CurrentCultureIgnoreCase)
      Next

      ' $(DirJob) and $(DirNc) include their closing parenthesis, so the earlier pass cannot touch
      ' $(DirJobBase) or $(DirNcBase).
      strVal = Vb6Replace(strVal, "$(DirJobBase)", _DirJobBase, 1, -1, StringComparison.CurrentCultureIgnoreCase)
      strVal = Vb6Replace(strVal, "$(DirNcBase)", _DirNcBase, 1, -1, StringComparison.CurrentCultureIgnoreCase)

      ' Falls Datenbankwert enthalten, diese jetzt ersetzen
      strVal = ReplaceParamsDb(strVal, False)

      ' Column values were inserted without file-name character replacement, unlike in
      ' ReplaceParamsDir, and this drive-placeholder pass runs after them, so it also sees text
      ' that came from columns.
      strVal = EvteVik.PathReplacePlaceholder(strVal)


      ' Nothing skips $(ActiveFile); an empty string replaces it with empty text.
      If Not strActiveFile Is Nothing Then
        strVal = Vb6Replace(strVal, "$(ActiveFile)", strActiveFile, 1, -1, StringComparison.CurrentCultureIgnoreCase)
      End If

      If lstSelFiles IsNot Nothing Then
        ' Indices in the text are one-based: $(SelFiles(1)) takes lstSelFiles(0), and each entry
        ' first goes through EvteVik.GetFileIfZipFileEntry with the CAM temp directory.
        For i = 0 To lstSelFiles.Count - 1
          strVal = Vb6Replace(strVal, "$(SelFiles(" & (i + 1).ToString & "))", EvteVik.GetFileIfZipFileEntry(lstSelFiles(i), TmpDirCam()), 1, -1, StringComparison.CurrentCultureIgnoreCase)
        Next i
      End If
      Return strVal
    Catch ex As Exception
      ' On error the result is an empty string, not the input.
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
      Return ""
    End Try
  End Function

  ''' <summary>
  ''' Prüft, ob sich in der Textkonstante Programmparameter befinden. Wenn ja,
  ''' werden sie mit den entsrpechenden Werten ersetzt.
  ''' </summary>
  ''' <param name="strVal">z.B "$(DirSubMat)"</param>
  ''' <returns>z.B. "V2A</returns>
  ''' <remarks>
  ''' </remarks>
  Public Function ReplaceParamsDir(ByVal strVal As String) As String
    ' Three passes in fixed order: drive placeholders, then ReplaceLeftRightMid with _Filename,
    ' then column values with invalid file-name characters replaced, since the result is used as a
    ' path.
    Try
      ' Falls Laufwerke als Zeichen auf dem Map-Server enthalten sind...
      strVal = EvteVik.PathReplacePlaceholder(strVal)
      ' Dateiname als Link ersetzen
      strVal = ReplaceLeftRightMid(strVal, _Filename)
      ' Falls Datenbankwert enthalten, diese jetzt ersetzen
      strVal = ReplaceParamsDb(strVal, True)
      Return strVal
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
      Return ""
    End Try
  End Function

  ''' <summary>
  ''' Prüft, ob sich in der Textkonstante Programmparameter befinden. Wenn ja,
  ''' werden sie mit den entsrpechenden Werten ersetzt.
  ''' </summary>
  ''' <param name="strVal">z.B "$(DirSubMat)"</param>
  ''' <returns>z.B. "V2A</returns>
  ''' <remarks>
  ''' </remarks>
  Public Function ReplaceParamsDirSub(ByVal strVal As String) As String
    ' Like ReplaceParamsDir but without the drive-placeholder pass, for subdirectory templates
    ' that are combined with a base later.
    Try
      ' Dateiname als Link ersetzen
      strVal = ReplaceLeftRightMid(strVal, _Filename)
      ' Falls Datenbankwert enthalten, diese jetzt ersetzen
      strVal = ReplaceParamsDb(strVal, True)
      Return strVal
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
      Return ""
    End Try
  End Function

  ''' <summary>
  ''' Prüft, ob sich in der Textkonstante Programmparameter befinden. Wenn ja,
  ''' werden sie mit den entsrpechenden Werten ersetzt.
  ''' </summary>
  ''' <param name="strVal">text to be replaced</param>
  ''' <returns>text with replacements</returns>
  ''' <remarks>
  ''' </remarks>
  Public Function ReplaceParamsDb(ByVal strVal As String, ByVal bolReplaceInvalidFileNameChars As Boolean) As String
    Try
      ' Text without $( needs no work and is returned at once; the same test after each column
      ' ends the loops early.
      If strVal.IndexOf("$(", StringComparison.CurrentCultureIgnoreCase) = -1 Then
        Return strVal
      End If

      If strVal.IndexOf("$(UserName)", StringComparison.CurrentCultureIgnoreCase) > -1 Then
        strVal = Vb6Replace(strVal, "$(UserName)", EvteVik.Username, 1, -1, StringComparison.CurrentCultureIgnoreCase)
      End If

      If _drD IsNot Nothing Then
        ' ToString expressions are handled before the plain column pass, which would otherwise
        ' replace the inner $(Column) and break the pattern ReplaceToString looks for.
        If strVal.IndexOf("$(ToString(", StringComparison.CurrentCultureIgnoreCase) > -1 Then
          strVal = ReplaceToString(strVal, bolReplaceInvalidFileNameChars)
        End If
        For Each dc As DataColumn In _drD.Table.Columns
          Dim strWhat As String = "$(" & dc.ColumnName & ")"
          ' A null value becomes the column name in parentheses without the dollar sign; e.g. a
          ' null Material turns $(Material) into (Material), which is then no longer seen as a
          ' placeholder.
          Dim strDefault As String = "(" & dc.ColumnName & ")"
          Dim str As String = NZ(_drD(dc.ColumnName), strDefault).ToString
          If bolReplaceInvalidFileNameChars Then
            str = ReplaceInvalidFileNameChars(str)
          End If
          strVal = Vb6Replace(strVal, strWhat, str, 1, -1, StringComparison.CurrentCultureIgnoreCase)
          If strVal.IndexOf("$(", StringComparison.CurrentCultureIgnoreCase) = -1 Then Return strVal
        Next
      End If

      ' The machine row is processed after the record, so a column name in both tables takes the
      ' record's value and only machine-only names are filled from here.
      If _drM IsNot Nothing Then
        For Each dc As DataColumn In _drM.Table.Columns
          Dim strWhat As String = "$(" & dc.ColumnName & ")"
          Dim strDefault As String = "(" & dc.ColumnName & ")"
          Dim str As String = NZ(_drM(dc.ColumnName), strDefault).ToString
          If bolReplaceInvalidFileNameChars Then
            str = ReplaceInvalidFileNameChars(str)
          End If
          strVal = Vb6Replace(strVal, strWhat, str, 1, -1, StringComparison.CurrentCultureIgnoreCase)
          If strVal.IndexOf("$(", StringComparison.CurrentCultureIgnoreCase) = -1 Then Return strVal
        Next
      End If

      Return strVal
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
      Return ""
    End Try

  End Function

  ''' <summary>
  ''' Runs ReplaceLeft, ReplaceRight and ReplaceMid in this order on the same text with the same
  ''' replacement value.
  ''' </summary>
  Private Function ReplaceLeftRightMid(ByVal strExpression As String, ByVal strReplace As String) As String
    strExpression = ReplaceLeft(strExpression, strReplace)
    strExpression = ReplaceRight(strExpression, strReplace)
    strExpression = ReplaceMid(strExpression, strReplace)
    Return strExpression
  End Function

  ''' <summary>
  ''' Relies on the caller having checked _drD for Nothing, as ReplaceParamsDb does.
  ''' </summary>
  Private Function ReplaceToString(ByVal strVal As String, ByVal bolReplaceInvalidFileNameChars As Boolean) As String
    If strVal.IndexOf("$(ToString(", StringComparison.CurrentCultureIgnoreCase) = -1 Then
      Return strVal
    End If

    Dim str As String = String.Empty
    Dim strReplace As String = String.Empty
    Dim arr As String() = Nothing
    Dim strValue As String = String.Empty
    Dim dc As DataColumn = Nothing
    ' Matches $(ToString( up to the first three consecutive closing parentheses; the lazy group
    ' keeps two expressions in one text apart.
    Dim strPattern As String = "[$][(]ToString[(](.+?[)])[)]{2}"
    Dim matches As MatchCollection = Regex.Matches(strVal, strPattern, RegexOptions.IgnoreCase Or
       RegexOptions.Multiline Or
       RegexOptions.Singleline)
    For Each match As Match In matches
      str = match.Value
      ' E.g. $(ToString($(CreateDate),(yyyyMMdd))) is cut after $(ToString, stripped of leading (
      ' and trailing ) characters to $(CreateDate),(yyyyMMdd, and split at the first comma into
      ' column part and format part.
      arr = str.Substring("$(ToString".Length).Trim.TrimStart("(").TrimEnd(")").Trim.Split(",".ToCharArray, 2)
      ' Without a comma the format is empty, which gives the default string form for the formatted
      ' types.
      If arr.Length < 2 Then arr = New String() {arr(0), String.Empty}
      strValue = String.Empty
      ' Strips $, ( and ) so the parts in the example become CreateDate and yyyyMMdd.
      arr(0) = arr(0).Trim.TrimStart("$").TrimStart("(").TrimEnd(")").Trim
      arr(1) = arr(1).Trim.TrimStart("(").TrimEnd(")").Trim
      ' Now, in any casing, formats the current local time instead of a column value.
      If arr(0).ToLower = "Now".ToLower Then
        strValue = Now.ToString(arr(1))
      Else
        If _drD.Table.Columns.Contains(arr(0)) Then
          dc = _drD.Table.Columns(arr(0))
          If _drD(dc.ColumnName) IsNot DBNull.Value Then
            ' Only Date, Double, Int16 and Integer columns apply the format; other types are
            ' converted with CStr and ignore it, and a missing column or null value gives an empty
            ' string.
            If dc.DataType Is GetType(Date) Then
              strValue = CDate(_drD(dc.ColumnName)).ToString(arr(1))
            ElseIf dc.DataType Is GetType(Double) Then
              strValue = CDbl(_drD(dc.ColumnName)).ToString(arr(1))
            ElseIf dc.DataType Is GetType(Int16) Then
              strValue = CShort(_drD(dc.ColumnName)).ToString(arr(1))
            ElseIf dc.DataType Is GetType(Integer) Then
              strValue = CInt(_drD(dc.ColumnName)).ToString(arr(1))
            Else
              strValue = CStr(_drD(dc.ColumnName))
            End If
          Else
            strValue = String.Empty
          End If
        Else
          strValue = String.Empty
        End If
      End If
      If bolReplaceInvalidFileNameChars Then
        strValue = ReplaceInvalidFileNameChars(strValue)
      End If
      ' The whole matched expression is replaced, so identical expressions elsewhere in the text
      ' get the same value in one step.
      strVal = Vb6Replace(strVal, str, strValue, 1, -1, StringComparison.CurrentCultureIgnoreCase)
    Next
    Return strVal
  End Function

#End Region

#Region "Eigenschaften-Interface"
  ''' <summary>
  ''' Dateinamen und Extension unverändert (original) [read-only]
  ''' </summary>
  ''' <returns>Dateinamen und Extension unverändert (original)</returns>
  ''' <remarks>
  ''' </remarks>
  Public ReadOnly Property FilenameOrg() As String
    Get
      Return _FilenameOrg
    End Get
  End Property

  ''' <summary>
  ''' Dateinamen ohne Extension [read-only]
  ''' </summary>
  ''' <returns>Dateinamen ohne Extension</returns>
  ''' <remarks>
  ''' </remarks>
  Public ReadOnly Property Filename() As String
    Get
      ' For Elc records this is the reference electrode name; GetFile and ReplaceParamsDir use
      ' this value, not FilenameOrg.
      Return _Filename
    End Get
  End Property

  ''' <summary>
  ''' Verzeichnistyp (-1 = unbelegt)
  ''' </summary>
  ''' <returns>Verzeichnistyp (-1 = unbelegt)</returns>
  ''' <remarks>
  ''' </remarks>
  Public ReadOnly Property DirType() As Integer
    Get
      Return _DirType
    End Get
  End Property

  ''' <summary>
  ''' Job-Basisverzeichnis
  ''' </summary>
  ''' <returns>Job-Basisverzeichnis</returns>
  ''' <remarks>
  ''' </remarks>
  Public ReadOnly Property DirJobBase() As String
    Get
      ' Already resolved: contains the per-file folder when the directory type asks for it, but
      ' never the machine set.
      Return _DirJobBase
    End Get
  End Property

  ''' <summary>
  ''' NC-Basisverzeichnis
  ''' </summary>
  ''' <returns>NC-Basisverzeichnis</returns>
  ''' <remarks>
  ''' </remarks>
  Public ReadOnly Property DirNcBase() As String
    Get
      Return _DirNcBase
    End Get
  End Property

  ''' <summary>
  ''' MachineSet
  ''' </summary>
  ''' <returns>MachineSet</returns>
  ''' <remarks>
  ''' </remarks>
  Public ReadOnly Property MachineSet() As String
    Get
      Return _MachineSet
    End Get
  End Property

  ''' <summary>
  ''' Job-Verzeichnis
  ''' </summary>
  ''' <returns>Job-Verzeichnis</returns>
  ''' <remarks>
  ''' </remarks>
  Public ReadOnly Property DirJob() As String
    Get
      ' Resolved job path including the machine-set folder; empty when the machine has no
      ' PepsDirectory.
      Return _DirJob
    End Get
  End Property

  ''' <summary>
  ''' NC-Verzeichnis
  ''' </summary>
  ''' <returns>NC-Verzeichnis</returns>
  ''' <remarks>
  ''' </remarks>
  Public ReadOnly Property DirNc() As String
    Get
      ' Follows the job base when the machine has no NcDirectory.
      Return _DirNc
    End Get
  End Property

  ''' <summary>
  ''' Verzeichnis für Zertifikatsdateien (_FullFileOpt)
  ''' </summary>
  ''' <returns>Verzeichnis für Zertifikatsdateien (_FullFileOpt)</returns>
  ''' <remarks>
  ''' </remarks>
  Public ReadOnly Property DirOpt() As String
    Get
      ' Resolved option path; a relative machine setting has already been placed under DirNc.
      Return _DirOpt
    End Get
  End Property

  ''' <summary>
  ''' Nc-Exportverzeichnis für _drM("NcExportDirectory")
  ''' </summary>
  ''' <returns>Nc-Exportverzeichnis</returns>
  ''' <remarks>
  ''' </remarks>
  Public ReadOnly Property DirNcExport() As String
    Get
      Return _DirNcExport
    End Get
  End Property

  ''' <summary>
  ''' Exportverzeichnis für _drM("ExportDirectory")
  ''' </summary>
  ''' <returns>Exportverzeichnis</returns>
  ''' <remarks>
  ''' </remarks>
  Public ReadOnly Property DirExport() As String
    Get
      Return _DirExport
    End Get
  End Property

  ''' <summary>
  ''' Dateiendungen (für _drD) ohne "." [read-only]
  ''' </summary>
  ''' <returns>Dat-File-Extension</returns>
  ''' <remarks>
  ''' </remarks>
  Public ReadOnly Property ExtDat() As String
    Get
      ' The extension properties read through GetValStr, so the record row wins over the local and
      ' machine rows when it has the same column.
      Return GetValStr("DatFileExtension")
    End Get
  End Property

  ''' <summary>
  ''' Job-File-Extension (für _drM)
  ''' </summary>
  ''' <returns>Job-File-Extension</returns>
  ''' <remarks>
  ''' </remarks>
  Public ReadOnly Property ExtJob() As String
    Get
      Return GetValStr("PepsFileExtension")
    End Get
  End Property

  Public ReadOnly Property ExtJobBak() As String
    Get
      Return GetValStr("PepsBakFileExtension")
    End Get
  End Property

  ''' <summary>
  ''' Nc-File-Extension (für _drM)
  ''' </summary>
  ''' <returns>Nc-File-Extension</returns>
  ''' <remarks>
  ''' </remarks>
  Public ReadOnly Property ExtNc() As String
    Get
      Return GetValStr("NcFileExtension")
    End Get
  End Property

  ''' <summary>
  ''' Set-File-Extension (für _drM)
  ''' </summary>
  ''' <returns>Set-File-Extension</returns>
  ''' <remarks>
  ''' </remarks>
  Public ReadOnly Property ExtSet() As String
    Get
      Return GetValStr("SetFileExtension")
    End Get
  End Property

  ''' <summary>
  ''' Opt-File-Extension (für _drM)
  ''' </summary>
  ''' <returns>Opt-File-Extension</returns>
  ''' <remarks>
  ''' </remarks>
  Public ReadOnly Property ExtOpt() As String
    Get
      Return GetValStr("OptNcFileExtension")
    End Get
  End Property

  ''' <summary>
  ''' NC-Daten-Typ (enumCamDataType)
  ''' </summary>
  ''' <returns>NC-Daten-Typ (enumCamDataType)</returns>
  ''' <remarks>
  ''' </remarks>
  Public ReadOnly Property NcDataType() As enumCamDataType
    Get
      Return _CamDataType
    End Get
  End Property

  ''' <summary>
  ''' existieren Ref.-Elektroden-Daten?
  ''' </summary>
  ''' <returns>existieren Ref.-Elektroden-Daten?</returns>
  ''' <remarks>
  ''' </remarks>
  Public ReadOnly Property HasRefElectrode() As Boolean
    Get
      ' True when the reference electrode name replaced the file name, compared ignoring case;
      ' other types, a null ElecRefFilename or an equal name give False.
      Return (_FilenameOrg.ToLower <> _Filename.ToLower)
    End Get
  End Property
#End Region

#Region "Funktionen/Subs - generell verwendbar"
  ''' <summary>
  ''' Werte aus CamData (Datenbank) als Textdatei speichern
  ''' </summary>
  ''' <param name="strTxtFile">Vollname der Textdatei (Settings.ini, etc.)</param>
  ''' <param name="strFullFile">Pfad- und Dateiname zu übergeben oder unterdrücken (FullFile=...)</param>
  ''' <param name="strPrgCall">Aufrufendes Programm</param>
  ''' <param name="intCodepage">Codepage für Conversion</param>
  ''' <param name="intDataFileMode">0=Default; 1=Settings.ini-Variante; 2=NCVerw-Variante</param>
  ''' <remarks>Wird für draht erodieren verwendet</remarks>
  Public Sub WriteDataFileInfo(ByVal strTxtFile As String, ByVal strFullFile As String, ByVal strPrgCall As String, ByVal intCodepage As Integer, ByVal intDataFileMode As Integer)
    ' The file is created or overwritten with the chosen encoding; a codepage of 0 keeps
    ' Text.Encoding.Default, and a Nothing or empty target name writes nothing.
    Try
      Dim txte As Text.Encoding = Text.Encoding.Default
      If Not intCodepage = 0 Then
        txte = Text.Encoding.GetEncoding(intCodepage)
      End If
      If strTxtFile Is Nothing Then Exit Sub
      If strTxtFile.Length = 0 Then Exit Sub
      strTxtFile = EvteVik.PathReplacePlaceholder(strTxtFile)
      ' The inner Try closes the writer on every path and passes errors on to the outer handler,
      ' which shows them.
      Dim txtWrite As New StreamWriter(strTxtFile, False, txte)
      Try
        If intDataFileMode = 1 Then
          If _drD IsNot Nothing Then
            txtWrite.WriteLine("[CAMMAN]")
            For Each dc As DataColumn In _drD.Table.Columns
              ' Mode 1 uses the column caption as key; continuation lines of multi-line values get
              ' a column-name prefix so each line stays a key=value pair.
              txtWrite.WriteLine(dc.Caption & "=" & GetValStr(dc.ColumnName).Replace(vbCrLf, vbCrLf & dc.ColumnName & "="))
            Next
            txtWrite.WriteLine("")
          End If
          If _drM IsNot Nothing Then
            txtWrite.WriteLine("[MACHINE]")
            ' Values come through GetValStr, which prefers the record and non-empty local values,
            ' so a [MACHINE] entry can show a value from another row with the same column name.
            For Each dc As DataColumn In _drM.Table.Columns
              txtWrite.WriteLine(dc.Caption & "=" & GetValStr(dc.ColumnName).Replace(vbCrLf, vbCrLf & dc.ColumnName & "="))
            Next
            txtWrite.WriteLine("")
          End If
          ' An empty strFullFile drops the [FullFile] section.
          If strFullFile.Length > 0 Then
            txtWrite.WriteLine("[FullFile]")
            txtWrite.WriteLine("FullFile=" & strFullFile)
            txtWrite.WriteLine("")
          End If
          txtWrite.WriteLine("[General]")
          txtWrite.WriteLine("ProgamCall=" & strPrgCall)
          txtWrite.WriteLine("DirJobBase=" & _DirJobBase)
          txtWrite.WriteLine("DirJob=" & _DirJob)
          txtWrite.WriteLine("DirNcBase=" & _DirNcBase)
          txtWrite.WriteLine("DirNc=" & _DirNc)
          txtWrite.WriteLine("DirExport=" & _DirExport)
          txtWrite.WriteLine("DirNcExport=" & _DirNcExport)
          txtWrite.WriteLine("DirOpt=" & _DirOpt)
          '...SetFileName ist über PolyLib.Settings.Init() ermittelbar
          '...Language   ist über Lorvotro_Env.dbo.LangTextGroupTree abrufbar
          txtWrite.WriteLine("")

        ElseIf intDataFileMode = 2 Then
          ' Notiz 30.09.06:
          ' Kap. 3.22.7 
          ' Bei Optifile muss NCVerw.txt bestückt sein mit Abhängigkeit:
          ' Laserschneiden: Eigenschaftsname "NclaserMask"
          ' Drahterodieren: Eigenschaftsname "OptiFile"
          txtWrite.WriteLine("[NCVERW]")
          ' Mode 2 writes a fixed key set; line breaks in single-line fields become spaces, dates
          ' keep the GetValStrDr format, and CreateDate, LastEditDate and DncDate each fill two
          ' keys with the same value.
          txtWrite.WriteLine("Bezeichnung=" & GetValStr("Name").Replace(vbCrLf, Chr(32)))
          txtWrite.WriteLine("Programmnummer=" & GetValStr("Programnumber").Replace(vbCrLf, Chr(32)))
          txtWrite.WriteLine("Teilenummer=" & GetValStr("Partnumber").Replace(vbCrLf, Chr(32)))
          txtWrite.WriteLine("Auftragsnummer=" & GetValStr("Ordernumber").Replace(vbCrLf, Chr(32)))
          txtWrite.WriteLine("Fertigungsplannummer=" & GetValStr("Drawingnumber").Replace(vbCrLf, Chr(32)))
          txtWrite.WriteLine("Werkstoff=" & GetValStr("Material").Replace(vbCrLf, Chr(32)))
          txtWrite.WriteLine("Maschine=" & GetValStr("Machine").Replace(vbCrLf, Chr(32)))
          txtWrite.WriteLine("Autor=" & GetValStr("Author").Replace(vbCrLf, Chr(32)))
          txtWrite.WriteLine("Bearbeiter=" & GetValStr("Programmer").Replace(vbCrLf, Chr(32)))
          txtWrite.WriteLine("Dateiname=" & GetValStr("Filename").Replace(vbCrLf, Chr(32)))
          txtWrite.WriteLine("Extension=")
          txtWrite.WriteLine("Freigegeben=" & GetValStr("Released").Replace(vbCrLf, Chr(32)))
          txtWrite.WriteLine("Version=" & GetValStr("Version").Replace(vbCrLf, Chr(32)))
          txtWrite.WriteLine("Erstellt am=" & GetValStr("CreateDate"))
          txtWrite.WriteLine("Erstellt um=" & GetValStr("CreateDate"))
          txtWrite.WriteLine("Letzter Aufruf=" & GetValStr("LastEditDate"))
          txtWrite.WriteLine("Letzter Aufruf um=" & GetValStr("LastEditDate"))
          txtWrite.WriteLine("Gültigkeitsdatum=" & GetValStr("Validuntil"))
          txtWrite.WriteLine("Nutzungsdatum=" & GetValStr("DncDate"))
          txtWrite.WriteLine("Nutzungszeit=" & GetValStr("DncDate"))
          txtWrite.WriteLine("Projekt-Nr.=" & GetValStr("ProjectNumber").Replace(vbCrLf, Chr(32)))
          txtWrite.WriteLine("Projekt-Bez.=" & GetValStr("ProjectName").Replace(vbCrLf, Chr(32)))
          txtWrite.WriteLine("MEHRFACH=")
          txtWrite.WriteLine("MEHRFACHUSER=")
          txtWrite.WriteLine("ZUSATZ1=" & GetValStr("Text01").Replace(vbCrLf, Chr(32)))
          txtWrite.WriteLine("ZUSATZ2=" & GetValStr("Text02").Replace(vbCrLf, Chr(32)))
          txtWrite.WriteLine("ARCHIV=" & GetValStr("DataArchive").Replace(vbCrLf, Chr(32)))
          txtWrite.WriteLine("Adresse=" & GetValStr("Adresstext").Replace(vbCrLf, Chr(32)))
          txtWrite.WriteLine("Adresstext=" & GetValStr("Adresstext").Replace(vbCrLf, Chr(32)))
          ' Only the comment stays multi-line, each further line repeated under the Kommentar key.
          txtWrite.WriteLine("Kommentar=" & GetValStr("DataComment").Replace(vbCrLf, vbCrLf & "Kommentar="))

        Else
          If _drD IsNot Nothing Then
            txtWrite.WriteLine("[CAMMAN]")
            For Each dc As DataColumn In _drD.Table.Columns
              ' Default mode: same layout as mode 1 but keyed by column name instead of caption.
              txtWrite.WriteLine(dc.ColumnName & "=" & GetValStr(dc.ColumnName).Replace(vbCrLf, vbCrLf & dc.ColumnName & "="))
            Next
            txtWrite.WriteLine("")
          End If
          If _drM IsNot Nothing Then
            txtWrite.WriteLine("[MACHINE]")
            For Each dc As DataColumn In _drM.Table.Columns
              txtWrite.WriteLine(dc.ColumnName & "=" & GetValStr(dc.ColumnName).Replace(vbCrLf, vbCrLf & dc.ColumnName & "="))
            Next
            txtWrite.WriteLine("")
          End If
          If strFullFile.Length > 0 Then
            txtWrite.WriteLine("[FullFile]")
            txtWrite.WriteLine("FullFile=" & strFullFile)
            txtWrite.WriteLine("")
          End If
          txtWrite.WriteLine("[General]")
          txtWrite.WriteLine("ProgamCall=" & strPrgCall)
          txtWrite.WriteLine("DirJobBase=" & _DirJobBase)
          txtWrite.WriteLine("DirJob=" & _DirJob)
          txtWrite.WriteLine("DirNcBase=" & _DirNcBase)
          txtWrite.WriteLine("DirNc=" & _DirNc)
          txtWrite.WriteLine("DirExport=" & _DirExport)
          txtWrite.WriteLine("DirNcExport=" & _DirNcExport)
          txtWrite.WriteLine("DirOpt=" & _DirOpt)
          txtWrite.WriteLine("")
        End If
      Catch ex As Exception
        ' Rethrown unchanged so Finally still closes the stream before the outer Catch reports the
        ' error.
        Throw
      Finally
        txtWrite.Close()
      End Try
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>
  ''' Wert aus CamData (Datenbank) ausheben
  ''' </summary>
  ''' <param name="Name">Bezeichnung der Datenquelle</param>
  ''' <param name="DefaultValue">bei Fehler oder Inhalt Null</param>
  ''' <returns>der gefundene Wert</returns>
  ''' <remarks>
  ''' </remarks>
  Public Function GetVal(ByVal Name As String, ByVal DefaultValue As Object) As Object
    ' Search order is local row, machine row, record row; a local column is returned even when
    ' null (as DefaultValue), a null machine value falls through to the record, and a name found
    ' nowhere returns DefaultValue.
    Try
      If _drML IsNot Nothing AndAlso _drML.Table.Columns.Contains(Name) Then
        Return NZ(_drML(Name), DefaultValue)
      End If
      If _drM IsNot Nothing AndAlso _drM.Table.Columns.Contains(Name) Then
        If Not IsDBNull(_drM(Name)) Then
          Return NZ(_drM(Name), DefaultValue)
        End If
      End If
      If _drD IsNot Nothing AndAlso _drD.Table.Columns.Contains(Name) Then
        Return NZ(_drD(Name), DefaultValue)
      End If
      Return DefaultValue
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
      Return DefaultValue
    End Try
  End Function

  ''' <summary>
  ''' Wert aus CamData (Datenbank) ausheben
  ''' </summary>
  ''' <param name="Name">Bezeichnung der Datenquelle</param>
  ''' <returns>der gefundene Wert</returns>
  ''' <remarks>
  ''' </remarks>
  Public Function GetValStr(ByVal Name As String) As String
    ' Order differs from GetVal: the record row first even if its value is empty, then a non-empty
    ' local value, then the machine row; a name found nowhere gives an empty string.
    Try
      If _drD IsNot Nothing AndAlso _drD.Table.Columns.Contains(Name) Then
        Return GetValStrDr(_drD, Name)
      End If
      If _drML IsNot Nothing AndAlso _drML.Table.Columns.Contains(Name) Then
        Dim strVal As String = GetValStrDr(_drML, Name)
        If strVal.Length > 0 Then Return strVal
      End If
      If _drM IsNot Nothing AndAlso _drM.Table.Columns.Contains(Name) Then
        Return GetValStrDr(_drM, Name)
      End If
      Return ""
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
      Return Nothing
    End Try
  End Function

  Private Function GetValStrDr(ByRef dr As DataRow, ByVal Name As String) As String
    Try
      ' Types are compared by name, and a missing column throws, which is why callers check
      ' Contains first; dates use a fixed month/day/year form whose escaped slashes stay / under
      ' any culture, and a null date gives an empty string.
      If dr.Table.Columns(Name).DataType.ToString = GetType(Date).ToString Then
        If dr(Name) Is DBNull.Value Then
          Return dr(Name).ToString
        Else
          Return CDate(dr(Name)).ToString("MM\/dd\/yyyy HH:mm:ss")
        End If
      ElseIf dr.Table.Columns(Name).DataType.ToString = GetType(Double).ToString Then
        ' Every comma becomes a dot, so a value shown as 1,5 under a culture with decimal commas
        ' is written as 1.5.
        Return dr(Name).ToString.Replace(",", ".")
      Else
        Return dr(Name).ToString
      End If
    Catch ex As Exception
      Throw
    End Try
  End Function
  ''' <summary>
  ''' Dictionary mit Werten anlegen
  ''' </summary>
  ''' <returns>Dicitionary mit CamDataNode-Werten</returns>
  ''' <remarks></remarks>
  Public Function GetDicXmlAttrs() As Dictionary(Of String, CamDataNode)
    Try
      ' Keys ignore case and the first entry for a name wins, so machine columns added first
      ' shadow record columns of the same name, though their value still comes from GetValStr.
      Dim dicDs As New Dictionary(Of String, CamDataNode)(StringComparer.CurrentCultureIgnoreCase)
      ' Without a record the dictionary stays empty; without a machine row only record columns are
      ' added.
      If _drD IsNot Nothing Then
        If _drM IsNot Nothing Then
          Dim camdn As JalleLia.CamDataNode = Nothing
          For Each dc As DataColumn In _drM.Table.Columns
            ' The five directory columns carry the resolved paths instead of the raw machine
            ' settings.
            If dc.ColumnName = "PepsDirectory" Then
              camdn = New CamDataNode(dc.ColumnName, dc.DataType.ToString, Me.DirJob)
            ElseIf dc.ColumnName = "NcDirectory" Then
              camdn = New CamDataNode(dc.ColumnName, dc.DataType.ToString, Me.DirNc)
            ElseIf dc.ColumnName = "OptNcDirectory" Then
              camdn = New CamDataNode(dc.ColumnName, dc.DataType.ToString, Me.DirOpt)
            ElseIf dc.ColumnName = "NcExportDirectory" Then
              camdn = New CamDataNode(dc.ColumnName, dc.DataType.ToString, Me.DirNcExport)
            ElseIf dc.ColumnName = "ExportDirectory" Then
              camdn = New CamDataNode(dc.ColumnName, dc.DataType.ToString, Me.DirExport)
            Else
              camdn = New CamDataNode(dc.ColumnName, dc.DataType.ToString, GetValStr(dc.ColumnName))
            End If
            If Not dicDs.ContainsKey(dc.ColumnName) Then
              dicDs.Add(dc.ColumnName, camdn)
            End If
          Next
        End If
        Dim camd As JalleLia.CamDataNode = Nothing
        For Each dc As DataColumn In _drD.Table.Columns
          camd = New CamDataNode(dc.ColumnName, dc.DataType.ToString, GetValStr(dc.ColumnName))
          If Not dicDs.ContainsKey(dc.ColumnName) Then
            dicDs.Add(dc.ColumnName, camd)
          End If
        Next
      End If
      Return dicDs
    Catch ex As Exception
      Throw
    End Try
  End Function
  ''' <summary>
  ''' DataSet mit Machine- und NC-Daten erzeugen
  ''' </summary>
  ''' <returns>DataSet mit Machine- und NC-Daten</returns>
  ''' <remarks>
  ''' </remarks>
  Public Function GetDs() As DataSet
    ' Returns Nothing when there is no record; otherwise a new DataSet named CAMMAN with one row
    ' each in MACHINE and NCDATA, which requires source tables of those names and a machine row.
    Try
      Dim ds As DataSet = Nothing
      If _drD IsNot Nothing Then
        ds = New DataSet("CAMMAN")
        ' Table Clone copies only the schema, so the rows are added separately from their
        ' ItemArray values.
        ds.Tables.Add(_drM.Table.Clone)
        ds.Tables.Add(_drD.Table.Clone)
        ds.AcceptChanges()

        ds.Tables("MACHINE").Rows.Add(_drM.ItemArray)
        ' Non-empty resolved directories overwrite the raw column values in the copy; the source
        ' rows keep their values.
        If _DirJob.Length > 0 Then ds.Tables("MACHINE").Rows(0)("PepsDirectory") = _DirJob
        If _DirNc.Length > 0 Then ds.Tables("MACHINE").Rows(0)("NcDirectory") = _DirNc
        If _DirOpt.Length > 0 Then ds.Tables("MACHINE").Rows(0)("OptNcDirectory") = _DirOpt
        ' AcceptChanges leaves the copied rows in the Unchanged state, so the DataSet does not
        ' report them as added.
        ds.Tables("MACHINE").AcceptChanges()
        ds.Tables("NCDATA").Rows.Add(_drD.ItemArray)
        ds.Tables("NCDATA").AcceptChanges()
        ds.AcceptChanges()
      End If
      Return ds
    Catch ex As Exception
      Throw
    End Try
  End Function

  ''' <summary>
  ''' Datenobjekt Clonen
  ''' </summary>
  ''' <returns>das aus dem Datenobjekt kopierte Objekt</returns>
  ''' <remarks>
  ''' </remarks>
  Public Function Clone() As CamData
    ' MemberwiseClone is a shallow copy: the clone shares the DataRows and the three subdirectory
    ' lists with this object, while the string fields simply point to the same immutable values.
    Return DirectCast(MemberwiseClone(), CamData)
  End Function

  ''' <summary>
  ''' Prüfen, ob und wie das Verzeichnis existiert 1 = Job; 2 = NC; 4 = Opt (als Bitflags)
  ''' </summary>
  ''' <returns>0 = Hauptverzeichnis(se) existieren nicht; 1 = Job-; 2 = NC-; 4 = Opt-Verzeichnis existiert (kombiniert)</returns>
  ''' <remarks>
  ''' </remarks>
  Public Function GetDirStatus() As Integer
    ' Builds a bit set of 1 for job, 2 for NC and 4 for option folder, each only when the path is
    ' set and the folder exists; e.g. existing job and option folders give 1 Or 4 = 5.
    Dim intStatus As Integer = 0
    If _DirJob.Length > 0 Then
      If Directory.Exists(_DirJob) Then intStatus = intStatus Or 1
    End If
    If _DirNc.Length > 0 Then
      If Directory.Exists(_DirNc) Then intStatus = intStatus Or 2
    End If
    If _DirOpt.Length > 0 Then
      If Directory.Exists(_DirOpt) Then intStatus = intStatus Or 4
    End If
    Return intStatus
  End Function
#End Region

End Class
