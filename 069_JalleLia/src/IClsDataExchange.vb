Imports BrariTro

''' <summary>
''' Options, connections and export/import operations of one data exchange. The nested enums are
''' qualified through the interface, e.g. IClsDataExchange.enumExpMode.
''' </summary>
Public Interface IClsDataExchange
    ''' <summary>Data and Files Exchange Call Mode.</summary>
    Enum enumExpCallMode
            ''' <summary>
            ''' There are no explicit values or XmlEnum attributes. ToDir=0, ToDb=1 and ToZip=2
            ''' follow declaration order, and XML uses the member names, so reordering or renaming
            ''' changes stored values.
            ''' </summary>
            ToDir
            ToDb
            ToZip
        End Enum
#Region "Definitions Exp"

    ''' <summary>Data and Files Exchange Mode.</summary>
    Enum enumExpMode
        ''' <summary>
        ''' XmlEnum makes XmlSerializer write "0", "1" or "2" instead of the member name. Members
        ''' may be renamed, but these strings must stay unique and unchanged. Only three
        ''' combinations exist: moving data always goes with moving files.
        ''' </summary>
        <Xml.Serialization.XmlEnum("0"), ComponentModel.Description("Data & Files Copy")>
        DataCopyFilesCopy = 0
        <Xml.Serialization.XmlEnum("1"), ComponentModel.Description("Data Copy & Files Move")>
        DataCopyFilesMove = 1
        <Xml.Serialization.XmlEnum("2"), ComponentModel.Description("Data & Files Move")>
        DataMoveFilesMove = 2
        End Enum

    ''' <summary>Data and Files Exchange Mode.</summary>
    Enum enumExpModeZip
        ''' <summary>
        ''' The zip counterpart of enumExpMode, with one choice for data and files together.
        ''' </summary>
        <Xml.Serialization.XmlEnum("0"), ComponentModel.Description("Copy")>
        Copy = 0
        <Xml.Serialization.XmlEnum("1"), ComponentModel.Description("Move")>
        Move = 1
    End Enum

#End Region ' Definitions

#Region "Definitions Imp"
    ''' <summary>Reihen Ex-/Import Mode beim Ex-/Import.</summary>
    Enum enumExpRowModeD
        ''' <summary>
        ''' There is no zero member, so an unset field (0) matches none of these. AddUpdate is 3 =
        ''' Add Or Update, so a bit test for Add or for Update also matches AddUpdate.
        ''' </summary>
        <Xml.Serialization.XmlEnum("1"), ComponentModel.Description("Add")>
        Add = 1
        <Xml.Serialization.XmlEnum("2"), ComponentModel.Description("Update")>
        Update = 2
        <Xml.Serialization.XmlEnum("3"), ComponentModel.Description("Add & Update")>
        AddUpdate = 3
    End Enum

    ''' <summary>Reihen Ex-/Import Mode beim Ex-/Import.</summary>
    Enum enumExpRowModeM
        ''' <summary>
        ''' Unlike enumExpRowModeD, 0 (Ignore) is a valid value here.
        ''' </summary>
        <Xml.Serialization.XmlEnum("0"), ComponentModel.Description("Ignore")>
        Ignore = 0
        <Xml.Serialization.XmlEnum("1"), ComponentModel.Description("Add")>
        Add = 1
    End Enum

    ''' <summary>Reihen Ex-/Import Mode beim Ex-/Import.</summary>
    Enum enumImpModeFiles
        <Xml.Serialization.XmlEnum("0"), ComponentModel.Description("DirJob")>
        DirJob = 0
        <Xml.Serialization.XmlEnum("1"), ComponentModel.Description("DirNc")>
        DirNc = 1
    End Enum

    ''' <summary> Ds Rows Mode to import  </summary>
    Enum enumImpDsRowState
        ''' <summary>
        ''' The non-zero values equal DataRowState values, so they can be cast to DataRowState and
        ''' used as a row-state filter. Added_Modified is 4 Or 16 = 20. All = 0 has no DataRowState
        ''' counterpart and needs its own branch before any cast.
        ''' </summary>
        <Xml.Serialization.XmlEnum("0"), ComponentModel.Description("All")>
        All = 0
        <Xml.Serialization.XmlEnum("4"), ComponentModel.Description("Added")>
        Added = DataRowState.Added
        <Xml.Serialization.XmlEnum("16"), ComponentModel.Description("Modified")>
        Modified = DataRowState.Modified
        <Xml.Serialization.XmlEnum("20"), ComponentModel.Description("Added_Modified")>
        Added_Modified = DataRowState.Added Or DataRowState.Modified
    End Enum

    ''' <summary>Tables of NcData to Export.</summary>
    Enum enumTable
        ''' <summary>
        ''' Each XmlEnum string equals the numeric value. Keep both in step when adding a table.
        ''' </summary>
        <Xml.Serialization.XmlEnum("0"), ComponentModel.Description("Machine")>
        Machine = 0
        <Xml.Serialization.XmlEnum("1"), ComponentModel.Description("NcData")>
        NcData = 1
        <Xml.Serialization.XmlEnum("2"), ComponentModel.Description("NestAsm")>
        NestAsm = 2
        <Xml.Serialization.XmlEnum("3"), ComponentModel.Description("NestOrd")>
        NestOrd = 3
        <Xml.Serialization.XmlEnum("4"), ComponentModel.Description("NestCut")>
        NestCut = 4
        <Xml.Serialization.XmlEnum("5"), ComponentModel.Description("NestPrg")>
        NestPrg = 5
        <Xml.Serialization.XmlEnum("6"), ComponentModel.Description("NestPrgPrt")>
        NestPrgPrt = 6
        <Xml.Serialization.XmlEnum("7"), ComponentModel.Description("NestMode")>
        NestMode = 7
        <Xml.Serialization.XmlEnum("8"), ComponentModel.Description("Serialnumber")>
        Serialnumber = 8
    End Enum

#End Region ' Definitions

#Region "Definitions Db"

#End Region ' Definitions

#Region "Definitions Directory"
    ''' <summary>Beim Ex-/Import unterschiedlichen Verzeichnisse.</summary>
    Enum enumExpDirMode 'ausgehaendes VNP-File
        <Xml.Serialization.XmlEnum("0"), ComponentModel.Description("Machine NcExportDirectory")>
        DbNcExpDir = 0
        <Xml.Serialization.XmlEnum("1"), ComponentModel.Description("Machine ExportDirectory")>
        DbExpDir = 1
        <Xml.Serialization.XmlEnum("2"), ComponentModel.Description("Selected Directory")>
        SelDir = 2
    End Enum
    Enum enumExpDirDefaultMode
        <Xml.Serialization.XmlEnum("0"), ComponentModel.Description("<Temp>\<Filename>")>
        DirDefT = 0
        <Xml.Serialization.XmlEnum("1"), ComponentModel.Description("<Temp/Db>\<Filename>")>
        DirDefF = 1
        <Xml.Serialization.XmlEnum("2"), ComponentModel.Description("<Temp/Db>\<Machine>")>
        DirDefM = 2
    End Enum
#End Region ' Definitions

#Region "Properties Shared"
    Function ShowDialog() As System.Windows.Forms.DialogResult
    Function ShowDialogTask() As System.Windows.Forms.DialogResult
    Function HasErros() As Boolean
#End Region ' Properties

#Region "Properties Shared SelectRecords"
    ''' <summary>
    ''' Because this is typed as enumExpMode, moving data while copying files cannot be requested.
    ''' </summary>
    Property intExpMode As enumExpMode
    Property bolDrSrcDel() As Boolean
    Property bolDrSrcFilesDel() As Boolean
    Property bolDrSrcUpd() As Boolean
    Property bolNstRelDel() As Boolean
#End Region ' Properties

#Region "Properties Shared ExportRecords"
    Property ErrIgnore() As Boolean
    Property OverWrite() As Boolean
    Property OverWriteIterate() As Boolean
    ''' <summary>
    ''' This is read-only, so callers can only query it. Only the implementation sets it.
    ''' </summary>
    ReadOnly Property CancelAll() As Boolean
    Property ErrIterate() As Boolean
    Property intExpRowModeD() As enumExpRowModeD
    Property intExpRowModeM() As enumExpRowModeM
    Property intDirDefaultMode() As enumExpDirDefaultMode

    ''' <summary> The type of directory (machine/selected) in which to add the nc files.</summary>
    Property intExpDirMode() As enumExpDirMode
    Property strDstDir() As String
    Property intDatStructurMode() As enumCamDatStructurMode
    Property intFileRenameMode() As enumCamFileRenameMode
    Property intFileRenameModeDat() As enumCamFileRenameMode
    Property strExpFileExts() As String
    ''' <summary> The comment of the files to export.</summary>
    Property strSrcDataComment() As String
    Property strExpDsNcDataSchema() As String

#End Region ' Properties

#Region "Properties Shared Columns"
    ''' <summary>
    ''' This is declared as Integer rather than an enum, so the type gives no range check and
    ''' accepts any Integer.
    ''' </summary>
    Property intPrimaryKeyMode() As Integer
#End Region ' Properties

#Region "Properties Shared Logging"
    ReadOnly Property DtLog() As DataTable
    Function LogToKey(ByVal key As String) As String
#End Region ' Properties

#Region "Dispose"
    ''' <summary>
    ''' This interface declares Dispose without inheriting IDisposable. A Using block cannot take a
    ''' variable of this interface type, so callers must call Dispose explicitly.
    ''' </summary>
    Sub Dispose()
#End Region ' Dispose

#Region "Properties Shared DataTables"
    ''' <summary>Data Base Connection Class for Source.
    ''' AssignConn11 must be called before</summary>
    Property DbDcSrc() As BrariTroCls

    ''' <summary>Data Base Connection Class for Destination.
    ''' AssignConn11 must be called before</summary>
    Property DbDcDst() As BrariTroCls
#End Region ' Properties

#Region "Initialisations"
    Sub DbDcSrcInit()

    Sub DbDcDstInit()

    Sub DbDcDstInitWithoutSrc()
#End Region ' Initialisations

#Region "Properties Shared ExportFiles/Zip"
    Function ExportFilesToDir(ByVal strFilename As String,
                           ByVal objMyTask As SolmeFen.MyTask,
                           ByVal pce As SolmeFen.LorvotroProgressChangedEventArgs
                           ) As Boolean

    Function ExportToDb(ByVal strFilename As String,
                        ByVal objMyTask As SolmeFen.MyTask,
                        ByVal pce As SolmeFen.LorvotroProgressChangedEventArgs) As Boolean

    Function ExportToZip(ByVal strFilename As String,
                        ByVal strZipSuffix As String,
                        ByVal objMyTask As SolmeFen.MyTask,
                        ByVal pce As SolmeFen.LorvotroProgressChangedEventArgs) As Boolean

    Function ExportToRecycleBin(ByVal strFilename As String) As Boolean
#End Region ' Properties

#Region "Properties Shared ExportFiles"
    ''' <summary> Export all Files of an job from Dir NC-Path.
    ''' </summary>
    Function ExportFilesToDirNc(ByVal strFilename As String,
                           ByVal objMyTask As SolmeFen.MyTask,
                           ByVal pce As SolmeFen.LorvotroProgressChangedEventArgs) As Boolean

    ''' <summary> Export selected Files (FileInfo) full path or as Jobname.
    ''' </summary>
    ''' <param name="strFilename">ZipFile, Description or 
    '''     string.empty for DatasetsToExport</param>
    ''' <param name="lstSelFiles">All desired selected Files (lstModelsToExport) full path or as Jobname</param>
    ''' <returns>kTrue if succesful</returns>
    ''' <remarks>Requires: DbDcSrc(....)</remarks>
    Function ExportSelFilesToDirNc(ByVal strFilename As String,
                                  ByRef lstSelFiles As List(Of String)) As Boolean
#End Region ' Properties

#Region "Properties Shared ImportFiles/Zip"
    ''' <summary>Import aller Verarbeitungs-Daten sowie
    ''' aller entsprechenden Dateien eines Zip-Files.
    ''' Das Verzeichnis, in das die aus Zip kopierten Dateien kommen, wird mit dem Pfad
    ''' des Zip-Files gebildet, wo die Endung .zip durch .dat ersetzt ist.
    ''' <para>Das Zip-Archiv kann auch uebers Netz angesprochen werden. In diesem Fall
    ''' soll aber zuerst das Zip-File als Ganzes kopiert und vor dem Entpacken zurueck
    ''' geschrieben werden.</para></summary>
    ''' <returns>kTrue für Erfolg</returns>
    ''' <remarks>Requires: DbDcSrc(....)</remarks>
    Function ImportFromZip(ByVal zipFile As String) As Boolean
#End Region ' Properties

    ''' <summary>Import aller Verarbeitungs-Daten sowie
    ''' aller entsprechenden Dateien eines Zip-Files.
    ''' Das Verzeichnis, in das die aus Zip kopierten Dateien kommen, wird mit dem Pfad
    ''' des Zip-Files gebildet, wo die Endung .zip durch .dat ersetzt ist. 
    ''' <para>Das Zip-Archiv kann auch uebers Netz angesprochen werden. In diesem Fall
    ''' soll aber zuerst das Zip-File als Ganzes kopiert und vor dem Entpacken zurueck
    ''' geschrieben werden.</para></summary>
    ''' <returns>kTrue für Erfolg</returns>
    ''' <remarks>Requires: DbDcSrc(....)</remarks>
    Function ImportFiles(ByVal strFilename As String,
                           ByVal dtSrcD As DataTable,
                           ByVal strDirJob As String,
                           ByVal strDirNc As String,
                           ByVal strDirOpt As String,
                           ByVal intDirType As EnumCamDirType,
                           ByVal objMyTask As SolmeFen.MyTask,
                           ByVal pce As SolmeFen.LorvotroProgressChangedEventArgs) As Boolean

    Function ImportFromDbDeleteDr(ByVal strFilename As String) As Boolean

End Interface
