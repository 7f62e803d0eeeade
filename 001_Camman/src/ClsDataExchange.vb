Imports System.Data.Common
Imports System.IO
Imports System.Text
Imports SolmeFen
Imports JalleLia
Imports BrariTro
Imports EvteVik

''' <summary>
''' Moves one NC record at a time between a source and a destination, which can be a database, a
''' folder or a zip file. The commands are prepared once per connection by DbDcSrcInit and by
''' DbDcDstInit or DbDcDstInitWithoutSrc. Where a record can simply be skipped, the problem is
''' written to DtLog instead of being thrown. The bolDrSrc flags report what the last call changed
''' at the source.
''' </summary>
Public Class ClsDataExchange
    Implements IDisposable, IClsDataExchange
    ''' <summary>
    ''' Holds the names of the destination machines this instance has inserted, in the case used for
    ''' the insert. The methods that insert machines test it with a case-insensitive comparison
    ''' before inserting. A name is added only after its insert has committed, so a failed insert
    ''' leaves the name free for a later record to try again. New creates the list empty, and
    ''' nothing clears it during the run.
    ''' </summary>
    Private _lstDstM As List(Of String)
    ''' <summary>
    ''' Collects every message this class produces, each under a key that is usually a record
    ''' filename. LogToKey filters it on its "key" column and reads its "txt" column. HasErros,
    ''' ShowDialog and ShowDialogTask all work from this same table, so the messages of every record
    ''' in a run pile up here until Dispose.
    ''' </summary>
    Private _dtLog As clsDtLog
    ''' <summary>
    ''' Set once in New. It is sent as USERID, with the workstation name as WSID, on every lock
    ''' query, so all four lock commands leave out locks that carry exactly this user and
    ''' workstation pair.
    ''' </summary>
    Private _strUserId As String
    Private _strWsId As String
    Private _intDirDepth As Integer = -1
    ''' <summary>
    ''' Lower or Upper makes every method that writes to a destination recase MACHINE, FILENAME and
    ''' PROGRAMNUMBER before any destination lookup. For example, "p100" with Upper is counted,
    ''' inserted and read back as "P100". Any other value leaves the keys exactly as they were read.
    ''' </summary>
    Private _intPrimaryKeyCharacterCasing As CharacterCasing
    ''' <summary>
    ''' Read only by ExportFilesToDirNc and ExportSelFilesToDirNc. The database, zip and recycle-bin
    ''' methods do not look at the release state.
    ''' </summary>
    Private _bolDataReleased As Boolean = True
    Private _bolDataArchive As Boolean = True
    ''' <summary>
    ''' Only NstOn turns on the nesting reference checks in ExportToDb, ExportToDbOrginal,
    ''' ExportToZip and ExportToRecycleBin, and only while intExpMode is not DataCopyFilesCopy. The
    ''' value comes from the stored settings in New, and no property exposes it, so a caller cannot
    ''' change it for a single run.
    ''' </summary>
    Private _intNstRecordDeleteMode As clsPGAllUsersSettings.enumNstMode = clsPGAllUsersSettings.enumNstMode.NstOff
    ''' <summary>
    ''' The four copy flags are reset to False in New, and this class only passes them on. Every
    ''' FilesCopy and ZipUncompressDb call gets all four, while ZipCompressDs gets only ErrIterate
    ''' and ErrIgnore. What each flag does is decided inside those calls.
    ''' </summary>
    Private _overWriteIterate As Boolean = False
    Private _overWrite As Boolean = False
    Private _errIterate As Boolean = False
    Private _errIgnore As Boolean = False
    ''' <summary>
    ''' The log is owned by this instance and disposed with it, so read it or call LogToKey before
    ''' Dispose.
    ''' </summary>
    Public ReadOnly Property DtLog As DataTable Implements IClsDataExchange.DtLog
        Get
            Return _dtLog
        End Get
    End Property
    Public Property OverWriteIterate As Boolean Implements IClsDataExchange.OverWriteIterate
        Get
            Return _overWriteIterate
        End Get
        Set(value As Boolean)
            _overWriteIterate = value
        End Set
    End Property
    Public Property OverWrite As Boolean Implements IClsDataExchange.OverWrite
        Get
            Return _overWrite
        End Get
        Set(value As Boolean)
            _overWrite = value
        End Set
    End Property
    Public Property ErrIterate As Boolean Implements IClsDataExchange.ErrIterate
        Get
            Return _errIterate
        End Get
        Set(value As Boolean)
            _errIterate = value
        End Set
    End Property
    Public Property ErrIgnore As Boolean Implements IClsDataExchange.ErrIgnore
        Get
            Return _errIgnore
        End Get
        Set(value As Boolean)
            _errIgnore = value
        End Set
    End Property
    ''' <summary>
    ''' Set when any copy, zip or delete step reports Cancel. Nothing in this class clears it after
    ''' construction, so once set it stays set for the rest of the run.
    ''' </summary>
    Public ReadOnly Property CancelAll As Boolean Implements IClsDataExchange.CancelAll
        Get
            Return _cancelAll
        End Get
    End Property
    ''' <summary>
    ''' Supplies Init, the provider factory Pf, the connection string CnnStr, NcDataIsTable and
    ''' IsDbReadOnly to DbDcSrcInit. It also supplies Pf and CnnStr to every clsNst.NstPrgDelete
    ''' call, which receives those two values instead of the open source connection.
    ''' </summary>
    Private _DbDcSrc As BrariTro.BrariTroCls = Nothing
    ''' <summary>
    ''' The single open source connection. Every source command is created on it. Each source write
    ''' begins its own transaction on it, commits, and leaves the next write to begin another, so no
    ''' two source writes ever share a transaction.
    ''' </summary>
    Private _DbCnnSrc As DbConnection
    ''' <summary>
    ''' The destination counterpart of _DbDcSrc, read by DbDcDstInit and DbDcDstInitWithoutSrc.
    ''' </summary>
    Private _DbDcDst As BrariTro.BrariTroCls = Nothing
    Private _DbCnnDst As DbConnection
    ''' <summary>
    ''' Plays a different role in each method. It is the target folder in ExportFilesToDir and the
    ''' folder that receives the archive in ExportToZip. In the database exports and imports it is
    ''' the root under which the $(Machine) or $(Filename) machine directories are built. The NC
    ''' folder exports ignore it and use each record's DirNcExport instead.
    ''' </summary>
    Private _strDstDir As String
    ''' <summary>
    ''' The extension filter, read only by ExportFilesToDir. An empty value refuses every record
    ''' there with its own log message.
    ''' </summary>
    Private _strExpFileExts As String
    ''' <summary>
    ''' Read only inside DbDcSrcInit, so changing it afterwards neither creates nor removes the
    ''' nesting commands.
    ''' </summary>
    Private _bolNstRelDel As Boolean = True

    ''' <summary>
    ''' Replacing the source after DbDcSrcInit has run rebuilds nothing. The prepared commands stay
    ''' bound to the connection opened from the earlier value, while later NstPrgDelete calls read
    ''' Pf and CnnStr from whatever object is set here.
    ''' </summary>
    Public Property DbDcSrc As BrariTroCls Implements IClsDataExchange.DbDcSrc
        Get
            Return _DbDcSrc
        End Get
        Set(value As BrariTroCls)
            _DbDcSrc = value
        End Set
    End Property
    Public Property DbDcDst As BrariTroCls Implements IClsDataExchange.DbDcDst
        Get
            Return _DbDcDst
        End Get
        Set(value As BrariTroCls)
            _DbDcDst = value
        End Set
    End Property
    Public Property strDstDir As String Implements IClsDataExchange.strDstDir
        Get
            Return _strDstDir
        End Get
        Set(value As String)
            _strDstDir = value
        End Set
    End Property
    Public Property strExpFileExts As String Implements IClsDataExchange.strExpFileExts
        Get
            Return _strExpFileExts
        End Get
        Set(value As String)
            _strExpFileExts = value
        End Set
    End Property
    Public Property bolNstRelDel As Boolean Implements IClsDataExchange.bolNstRelDel
        Get
            Return _bolNstRelDel
        End Get
        Set(value As Boolean)
            _bolNstRelDel = value
        End Set
    End Property

    ''' <summary>
    ''' Chooses what happens to the source once a record has been written. DataCopyFilesCopy leaves
    ''' the source row and files alone. DataCopyFilesMove deletes the source files, and in
    ''' ExportToDb and ExportToDbOrginal it also sets DATAARCHIVE. DataMoveFilesMove deletes the
    ''' files and then the record itself. ImportFromZip applies the move modes to the archive file
    ''' instead.
    ''' </summary>
    Public Property intExpMode As IClsDataExchange.enumExpMode = IClsDataExchange.enumExpMode.DataCopyFilesCopy Implements IClsDataExchange.intExpMode
    Public Property intExpDirMode As IClsDataExchange.enumExpDirMode = IClsDataExchange.enumExpDirMode.SelDir Implements IClsDataExchange.intExpDirMode
    ''' <summary>
    ''' The insert and update decisions test this value bitwise, but the skip decisions compare it
    ''' with =. With the default AddUpdate, a missing row is inserted and an existing one is
    ''' updated. Pure Add skips a row that already exists, and pure Update skips one that is
    ''' missing. Each skip logs a message and returns True.
    ''' </summary>
    Public Property intExpRowModeD As IClsDataExchange.enumExpRowModeD = IClsDataExchange.enumExpRowModeD.AddUpdate Implements IClsDataExchange.intExpRowModeD
    ''' <summary>
    ''' Defaults to Ignore, so destination machines are created only when the caller sets a mode
    ''' with the Insert bit. Records for unknown machines are otherwise skipped with a log entry.
    ''' </summary>
    Public Property intExpRowModeM As IClsDataExchange.enumExpRowModeM = IClsDataExchange.enumExpRowModeM.Ignore Implements IClsDataExchange.intExpRowModeM
    ''' <summary>
    ''' Every record method resets bolDrSrcUpd; the methods that can delete also reset the other
    ''' two. Together they report what the last call did at the source: row updated, row deleted or
    ''' ready to delete, files deleted.
    ''' </summary>
    Public Property bolDrSrcUpd As Boolean = False Implements IClsDataExchange.bolDrSrcUpd
    Public Property bolDrSrcDel As Boolean = False Implements IClsDataExchange.bolDrSrcDel
    Public Property bolDrSrcFilesDel As Boolean = False Implements IClsDataExchange.bolDrSrcFilesDel
    ''' <summary>
    ''' Decides in DbDcSrcInit whether the delete command targets NCDATA or DATA.
    ''' </summary>
    Private _bolIsTableSrc As Boolean = False
    Private _bolIsTableDst As Boolean = False
    ''' <summary>
    ''' Starts True so no DNC date is stamped before DbDcSrcInit reads the real value. Only the DNC
    ''' date stamps in ExportFilesToDirNc and ExportSelFilesToDirNc check this flag.
    ''' </summary>
    Private _bolIsDbReadOnlySrc As Boolean = True
    ''' <summary>
    ''' Passed to GetCamFilesCopy as its two rename arguments by the database exports, ExportToZip,
    ''' ImportFromZip and ImportFiles. The folder exports build their copy lists with
    ''' GetCamFilesCopyToDir, which does not take these values.
    ''' </summary>
    Public Property intFileRenameMode As JalleLia.enumCamFileRenameMode = JalleLia.enumCamFileRenameMode.RenameIgnore Implements IClsDataExchange.intFileRenameMode
    Public Property intFileRenameModeDat As JalleLia.enumCamFileRenameMode = JalleLia.enumCamFileRenameMode.RenameIgnore Implements IClsDataExchange.intFileRenameModeDat
    Private _bolFileCopyJob As Boolean = True
    Private _bolFileCopyNc As Boolean = True
    ''' <summary>
    ''' Passed as the layout argument to GetCamFilesCopyToDir and GetCamFilesCopy.
    ''' ExportSelFilesToDirNc is the one method that passes DirDatNc in its place.
    ''' </summary>
    Public Property intDatStructurMode As JalleLia.enumCamDatStructurMode = JalleLia.enumCamDatStructurMode.DatNc Implements IClsDataExchange.intDatStructurMode
    ''' <summary>
    ''' Appended to the source row's DATACOMMENT after a successful run in DataCopyFilesCopy or
    ''' DataCopyFilesMove. Nothing or an empty string skips the comment update completely, so no
    ''' transaction is begun for it.
    ''' </summary>
    Public Property strSrcDataComment As String Implements IClsDataExchange.strSrcDataComment
    ''' <summary>
    ''' The path of the mapping file that ExportToDb reads for every record. Nothing, or a path to a
    ''' file that does not exist, makes the destination names equal to the source names before
    ''' recasing.
    ''' </summary>
    Public Property strExpDsNcDataSchema As String Implements IClsDataExchange.strExpDsNcDataSchema
    ''' <summary>
    ''' Compared only in ExportToDb. There, DateShortTime chooses the short text form when
    ''' CreateDate or LastEditDate is mapped into Filename or ProgramNumber.
    ''' </summary>
    Public Property intPrimaryKeyMode As Integer Implements IClsDataExchange.intPrimaryKeyMode
    ''' <summary>
    ''' DirDefM roots newly inserted destination machines under $(Machine), and any other value
    ''' roots them under $(Filename). ExportToDb, ExportToDbOrginal and ImportFromZip read it, while
    ''' ImportFiles always uses $(Filename).
    ''' </summary>
    Public Property intDirDefaultMode As IClsDataExchange.enumExpDirDefaultMode = IClsDataExchange.enumExpDirDefaultMode.DirDefT Implements IClsDataExchange.intDirDefaultMode
    ''' <summary>
    ''' Used only for its column lists, so every SELECT and schema probe reads the columns the typed
    ''' dataset defines.
    ''' </summary>
    Private _objDs As New JalleLia.DsNcData

    ''' <summary>
    ''' Must run before DbDcDstInit, which builds its insert and update column lists from the source
    ''' schemas loaded here. The connection is opened before any schema is read because
    ''' GetDataTableSchema executes a reader on it.
    ''' </summary>
    Public Sub DbDcSrcInit() Implements IClsDataExchange.DbDcSrcInit
        ' Any failure is rethrown unchanged. Commands already created stay in their fields, and
        ' ConnectionsClose checks each field for Nothing, so Dispose still works after an init
        ' that stopped partway.
        Try
            ' Init must run first because NcDataIsTable, IsDbReadOnly, Pf and CnnStr are all read
            ' right after it.
            _DbDcSrc.Init()
            _bolIsTableSrc = _DbDcSrc.NcDataIsTable
            _bolIsDbReadOnlySrc = _DbDcSrc.IsDbReadOnly
            ' The connection comes from the provider factory, so the same statements run against
            ' whichever provider DbDcSrc describes.
            _DbCnnSrc = _DbDcSrc.Pf.CreateConnection
            _DbCnnSrc.ConnectionString = _DbDcSrc.CnnStr
            _DbCnnSrc.Open()

            ' MACHINE is keyed only by ColumnName. NCDATA goes through the three-argument
            ' overload, which also marks FILENAME as a key column.
            _DtSrcMShm = GetDataTableSchema(_DbCnnSrc, "MACHINE")
            _DtSrcDShm = GetDataTableSchema(_DbCnnSrc, "NCDATA", "FILENAME")

            ' Each statement names its parameters twice: as @NAME in the SQL text and as a schema
            ' column in the trailing list. The two must agree, because only the list decides which
            ' parameters the command gets.
            _dbCmdSrcMSel = CreateCmd(_DbDcSrc, _DbCnnSrc, _DtSrcMShm, "SELECT " & _objDs.GetStrDataColumns("MACHINE", "") & " FROM MACHINE WHERE MACHINE=@MACHINE", "MACHINE")
            _dbCmdSrcDSel = CreateCmd(_DbDcSrc, _DbCnnSrc, _DtSrcDShm, "SELECT " & _objDs.GetStrDataColumns("NCDATA", "") & " FROM NCDATA WHERE FILENAME=@FILENAME", "FILENAME")

            ' When NCDATA is not a table, deletes go to DATA. Every read, and the DNCDATE,
            ' DATAARCHIVE and DATACOMMENT updates, still address NCDATA.
            If _bolIsTableSrc Then
                ' The delete takes its FILENAME parameter type from the NCDATA schema, even in the
                ' branch that deletes from DATA.
                _dbCmdSrcDDel = CreateCmd(_DbDcSrc, _DbCnnSrc, _DtSrcDShm, "DELETE FROM NCDATA WHERE FILENAME=@FILENAME", "FILENAME")
            Else
                _dbCmdSrcDDel = CreateCmd(_DbDcSrc, _DbCnnSrc, _DtSrcDShm, "DELETE FROM DATA WHERE FILENAME=@FILENAME", "FILENAME")
            End If

            ' Used only by ExportFilesToDirNc and ExportSelFilesToDirNc to stamp the current time
            ' once a copy has succeeded.
            _dbCmdSrcDUpdDncDate = CreateCmd(_DbDcSrc, _DbCnnSrc, _DtSrcDShm, "UPDATE NCDATA SET DNCDATE=@DNCDATE WHERE FILENAME=@FILENAME", "DNCDATE", "FILENAME")
            ' Used by ExportToDb and ExportToDbOrginal in DataCopyFilesMove. It is always called
            ' with True and with the filename as originally read.
            _dbCmdSrcDUpdDataArchive = CreateCmd(_DbDcSrc, _DbCnnSrc, _DtSrcDShm, "UPDATE NCDATA SET DATAARCHIVE=@DATAARCHIVE WHERE FILENAME=@FILENAME", "DATAARCHIVE", "FILENAME")
            ' Receives the whole combined comment text built by the export method, not only the
            ' newly added part.
            _dbCmdSrcDUpdDataCommand = CreateCmd(_DbDcSrc, _DbCnnSrc, _DtSrcDShm, "UPDATE NCDATA SET DATACOMMENT=@DATACOMMENT WHERE FILENAME=@FILENAME", "DATACOMMENT", "FILENAME")

            ' FILELOCK supplies the parameter types for FILENAME, WSID and USERID in both
            ' record-lock commands.
            _DtSrcL1Shm = GetDataTableSchema(_DbCnnSrc, "FILELOCK")
            ' Locks held by this same workstation and user pair are excluded, so a record the
            ' current user has open does not block that user's own export.
            _dbCmdSrcL1Cnt = CreateCmd(_DbDcSrc, _DbCnnSrc, _DtSrcL1Shm, "SELECT COUNT(*) FROM FILELOCK WHERE FILENAME=@FILENAME AND Not(WSID=@WSID AND USERID=@USERID)", "FILENAME", "WSID", "USERID")
            _dbCmdSrcL1Sel = CreateCmd(_DbDcSrc, _DbCnnSrc, _DtSrcL1Shm, "SELECT WSID, USERID, DATEID FROM FILELOCK WHERE FILENAME=@FILENAME AND Not(WSID=@WSID AND USERID=@USERID)", "FILENAME", "WSID", "USERID")

            ' FILELOCKTASKID is searched by a file PATH instead of a record name.
            ' CheckFileLockTaskIdSrc fills PATH with the record's job file.
            _DtSrcL2Shm = GetDataTableSchema(_DbCnnSrc, "FILELOCKTASKID")
            _dbCmdSrcL2Cnt = CreateCmd(_DbDcSrc, _DbCnnSrc, _DtSrcL2Shm, "SELECT COUNT(*) FROM FILELOCKTASKID WHERE PATH=@PATH AND Not(WSID=@WSID AND USERID=@USERID)", "PATH", "WSID", "USERID")
            _dbCmdSrcL2Sel = CreateCmd(_DbDcSrc, _DbCnnSrc, _DtSrcL2Shm, "SELECT WSID, USERID, DATEID FROM FILELOCKTASKID WHERE PATH=@PATH AND Not(WSID=@WSID AND USERID=@USERID)", "PATH", "WSID", "USERID")

            ' The nesting commands exist only when bolNstRelDel is True at the time of this call.
            ' The export methods run them whenever the mode is not DataCopyFilesCopy and the
            ' NstRecordDeleteMode setting is NstOn, so both settings must agree before this is
            ' called.
            If _bolNstRelDel Then
                ' These three schemas type the parameters of the twelve nesting commands below.
                ' NESTASM serves one lookup pair, NESTORD two and NESTPRGPRT three.
                _DtSrcNstAsmShm = GetDataTableSchema(_DbCnnSrc, "NESTASM")
                _DtSrcNstOrdShm = GetDataTableSchema(_DbCnnSrc, "NESTORD")
                _DtSrcNstPrtShm = GetDataTableSchema(_DbCnnSrc, "NESTPRGPRT")


                ' Every check is a COUNT and a SELECT DISTINCT over the same column. The count
                ' lets the export skip opening a reader when nothing matches. DISTINCT logs each
                ' referencing name only once, even when several rows name the same referencing
                ' record.
                _dbCmdSrcNstPrtAsmCnt = CreateCmd(_DbDcSrc, _DbCnnSrc, _DtSrcNstAsmShm, "SELECT COUNT(*) FROM NESTASM WHERE ASMPRTFILENAME=@ASMPRTFILENAME",
                                               "ASMPRTFILENAME")
                _dbCmdSrcNstPrtAsmSel = CreateCmd(_DbDcSrc, _DbCnnSrc, _DtSrcNstAsmShm, "SELECT DISTINCT ASMFILENAME FROM NESTASM WHERE ASMPRTFILENAME=@ASMPRTFILENAME",
                                               "ASMPRTFILENAME")

                _dbCmdSrcNstPrtOrdCnt = CreateCmd(_DbDcSrc, _DbCnnSrc, _DtSrcNstOrdShm, "SELECT COUNT(*) FROM NESTORD WHERE ORDPRTFILENAME=@ORDPRTFILENAME", "ORDPRTFILENAME")
                _dbCmdSrcNstPrtOrdSel = CreateCmd(_DbDcSrc, _DbCnnSrc, _DtSrcNstOrdShm, "SELECT DISTINCT ORDFILENAME FROM NESTORD WHERE ORDPRTFILENAME=@ORDPRTFILENAME", "ORDPRTFILENAME")

                _dbCmdSrcNstPrtPrgCnt = CreateCmd(_DbDcSrc, _DbCnnSrc, _DtSrcNstPrtShm, "SELECT COUNT(*) FROM NESTPRGPRT WHERE PRGPRTFILENAME=@PRGPRTFILENAME", "PRGPRTFILENAME")
                _dbCmdSrcNstPrtPrgSel = CreateCmd(_DbDcSrc, _DbCnnSrc, _DtSrcNstPrtShm, "SELECT DISTINCT PRGFILENAME FROM NESTPRGPRT WHERE PRGPRTFILENAME=@PRGPRTFILENAME", "PRGPRTFILENAME")


                _dbCmdSrcNstAsmOrdCnt = CreateCmd(_DbDcSrc, _DbCnnSrc, _DtSrcNstOrdShm, "SELECT COUNT(*) FROM NESTORD WHERE ORDASMFILENAME=@ORDASMFILENAME",
                                               "ORDASMFILENAME")
                _dbCmdSrcNstAsmOrdSel = CreateCmd(_DbDcSrc, _DbCnnSrc, _DtSrcNstOrdShm, "SELECT DISTINCT ORDFILENAME FROM NESTORD WHERE ORDASMFILENAME=@ORDASMFILENAME",
                                               "ORDASMFILENAME")

                _dbCmdSrcNstAsmPrgCnt = CreateCmd(_DbDcSrc, _DbCnnSrc, _DtSrcNstPrtShm, "SELECT COUNT(*) FROM NESTPRGPRT WHERE PRGASMFILENAME=@PRGASMFILENAME",
                                               "PRGASMFILENAME")
                _dbCmdSrcNstAsmPrgSel = CreateCmd(_DbDcSrc, _DbCnnSrc, _DtSrcNstPrtShm, "SELECT DISTINCT PRGFILENAME FROM NESTPRGPRT WHERE PRGASMFILENAME=@PRGASMFILENAME",
                                               "PRGASMFILENAME")

                _dbCmdSrcNstOrdPrgCnt = CreateCmd(_DbDcSrc, _DbCnnSrc, _DtSrcNstPrtShm, "SELECT COUNT(*) FROM NESTPRGPRT WHERE PRGORDFILENAME=@PRGORDFILENAME",
                                               "PRGORDFILENAME")
                _dbCmdSrcNstOrdPrgSel = CreateCmd(_DbDcSrc, _DbCnnSrc, _DtSrcNstPrtShm, "SELECT DISTINCT PRGFILENAME FROM NESTPRGPRT WHERE PRGORDFILENAME=@PRGORDFILENAME",
                                               "PRGORDFILENAME")
            End If
        Catch ex As Exception
            ' Throw without an argument keeps the original stack trace. Nothing is cleaned up
            ' here, so after a failure the caller still has to Dispose the instance to close the
            ' connection.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Needs DbDcSrcInit to have run first. The insert and update commands take only destination
    ''' columns that also appear in _DtSrcMShm and _DtSrcDShm, and those are Nothing until
    ''' DbDcSrcInit fills them.
    ''' </summary>
    Public Sub DbDcDstInit() Implements IClsDataExchange.DbDcDstInit
        Try
            ' Follows the same order as the source side: Init, open a connection from the provider
            ' factory, read the schemas, then build the commands.
            _DbDcDst.Init()
            _bolIsTableDst = _DbDcDst.NcDataIsTable
            _DbCnnDst = _DbDcDst.Pf.CreateConnection
            _DbCnnDst.ConnectionString = _DbDcDst.CnnStr
            _DbCnnDst.Open()

            ' The destination schemas give the column order and parameter types, while the source
            ' schemas, loaded earlier, only filter which columns take part.
            _DtDstMShm = GetDataTableSchema(_DbCnnDst, "MACHINE")
            _DtDstDShm = GetDataTableSchema(_DbCnnDst, "NCDATA", "FILENAME")

            _dbCmdDstMCnt = CreateCmd(_DbDcDst, _DbCnnDst, _DtDstMShm, "SELECT COUNT(*) FROM MACHINE WHERE MACHINE=@MACHINE", "MACHINE")
            ' Passing the source schema as the second table limits the insert to columns both
            ' sides have. If the destination MACHINE has ten columns and eight of them also exist
            ' at the source, the insert names those eight. The other two are left out of the
            ' statement, so they receive whatever the destination table supplies by default.
            _dbCmdDstMIns = CreateCmdInsert(_DbDcDst, _DbCnnDst, _DtDstMShm, _DtSrcMShm, "MACHINE")

            ' The machine row is read back after the insert or update, so the destination machine
            ' directories feed the destination CamData used for the file copy.
            _dbCmdMDstSel = CreateCmd(_DbDcDst, _DbCnnDst, _DtDstMShm, "SELECT " & _objDs.GetStrDataColumns("MACHINE", "") & " FROM MACHINE WHERE MACHINE=@MACHINE", "MACHINE")

            ' Counts rows by FILENAME. The methods treat 1 as "already there" and 0 as "missing"
            ' when choosing between skip, insert and update.
            _dbCmdDstDCnt = CreateCmd(_DbDcDst, _DbCnnDst, _DtDstDShm, "SELECT COUNT(*) FROM NCDATA WHERE FILENAME=@FILENAME", "FILENAME")
            _dbCmdDstDIns = CreateCmdInsert(_DbDcDst, _DbCnnDst, _DtDstDShm, _DtSrcDShm, "NCDATA")
            ' The update sets every shared column that is not a key and matches rows on the key
            ' columns. Those always include FILENAME when the destination has that column.
            _dbCmdDstDUpd = CreateCmdUpdate(_DbDcDst, _DbCnnDst, _DtDstDShm, _DtSrcDShm, "NCDATA")
            _dbCmdDstDSel = CreateCmd(_DbDcDst, _DbCnnDst, _DtDstDShm, "SELECT " & _objDs.GetStrDataColumns("NCDATA", "") & " FROM NCDATA WHERE FILENAME=@FILENAME", "FILENAME")
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' For destinations filled from a zip file or from a row the caller supplies, where no source
    ''' connection exists. The destination schema stands in for both sides, so every destination
    ''' column is included.
    ''' </summary>
    Public Sub DbDcDstInitWithoutSrc() Implements IClsDataExchange.DbDcDstInitWithoutSrc
        ' Only destination commands are prepared here. ImportFromZip uses nothing else, but
        ' ImportFiles reads the machine row through the source machine command, so it still needs
        ' DbDcSrcInit.
        Try
            _DbDcDst.Init()
            _bolIsTableDst = _DbDcDst.NcDataIsTable
            _DbCnnDst = _DbDcDst.Pf.CreateConnection
            _DbCnnDst.ConnectionString = _DbDcDst.CnnStr
            _DbCnnDst.Open()

            _DtDstMShm = GetDataTableSchema(_DbCnnDst, "MACHINE")
            _DtDstDShm = GetDataTableSchema(_DbCnnDst, "NCDATA", "FILENAME")

            _dbCmdDstMCnt = CreateCmd(_DbDcDst, _DbCnnDst, _DtDstMShm, "SELECT COUNT(*) FROM MACHINE WHERE MACHINE=@MACHINE", "MACHINE")
            ' With the destination schema on both sides, every destination MACHINE column becomes
            ' a parameter. The row later passed to SetCmdParaValues must therefore contain every
            ' one of those columns.
            _dbCmdDstMIns = CreateCmdInsert(_DbDcDst, _DbCnnDst, _DtDstMShm, _DtDstMShm, "MACHINE")

            _dbCmdMDstSel = CreateCmd(_DbDcDst, _DbCnnDst, _DtDstMShm, "SELECT " & _objDs.GetStrDataColumns("MACHINE", "") & " FROM MACHINE WHERE MACHINE=@MACHINE", "MACHINE")

            _dbCmdDstDCnt = CreateCmd(_DbDcDst, _DbCnnDst, _DtDstDShm, "SELECT COUNT(*) FROM NCDATA WHERE FILENAME=@FILENAME", "FILENAME")
            ' The same holds for NCDATA: every destination column becomes an insert parameter and,
            ' unless it is a key, an update SET parameter.
            _dbCmdDstDIns = CreateCmdInsert(_DbDcDst, _DbCnnDst, _DtDstDShm, _DtDstDShm, "NCDATA")
            _dbCmdDstDUpd = CreateCmdUpdate(_DbDcDst, _DbCnnDst, _DtDstDShm, _DtDstDShm, "NCDATA")
            _dbCmdDstDSel = CreateCmd(_DbDcDst, _DbCnnDst, _DtDstDShm, "SELECT " & _objDs.GetStrDataColumns("NCDATA", "") & " FROM NCDATA WHERE FILENAME=@FILENAME", "FILENAME")
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Reads no data. SchemaOnly together with KeyInfo returns only the column metadata, one row
    ''' per selected column.
    ''' </summary>
    Private Function GetDataTableSchema(ByRef dbCnn As DbConnection, strTable As String) As DataTable
        ' The command is built on the connection only to read metadata. With SchemaOnly the
        ' provider returns column information and no data rows.
        Dim dbCmd As DbCommand = dbCnn.CreateCommand
        ' The column list comes from the typed dataset, so the schema rows describe exactly the
        ' columns the SELECT, INSERT and UPDATE statements use, not every column the table holds.
        dbCmd.CommandText = String.Format("SELECT " & _objDs.GetStrDataColumns(strTable, "") & " FROM {0}", strTable)
        Dim dbDr As DbDataReader = dbCmd.ExecuteReader(CommandBehavior.SchemaOnly Or CommandBehavior.KeyInfo)
        ' The schema table has one row per selected column, with fields such as ColumnName,
        ' DataType, ColumnSize and IsKey. The three command builders read these fields.
        Dim dtSrcDShmTmp As DataTable = dbDr.GetSchemaTable
        dbDr.Close()
        ' KeyInfo can add hidden key columns that the SELECT did not ask for. They are dropped so
        ' the insert and update commands contain only the listed columns.
        If dtSrcDShmTmp.Columns.Contains("IsHidden") Then
            For Each dr As DataRow In dtSrcDShmTmp.Rows
                If dr("IsHidden") = True Then
                    dr.Delete()
                End If
            Next
        End If
        ' Commits the deletions so the hidden rows have really left the table before the key is
        ' set.
        dtSrcDShmTmp.AcceptChanges()
        ' Keyed by ColumnName so CreateCmd, CreateCmdInsert and CreateCmdUpdate can look a column
        ' up with Rows.Find.
        dtSrcDShmTmp.PrimaryKey = {dtSrcDShmTmp.Columns("ColumnName")}
        Return dtSrcDShmTmp
    End Function
    Private Function GetDataTableSchema(ByRef dbCnn As DbConnection, strTable As String, strPrimaryKey As String) As DataTable
        ' Builds the plain schema first through the two-argument overload, then adds the FILENAME
        ' key rule on top of it.
        Dim dtSrcDShmTmp As DataTable = GetDataTableSchema(dbCnn, strTable)
        dtSrcDShmTmp.PrimaryKey = {dtSrcDShmTmp.Columns("ColumnName")}
        ' The schema table can come back with IsKey read-only, so the column is unlocked before it
        ' is written.
        dtSrcDShmTmp.Columns("IsKey").ReadOnly = False
        ' Setting IsKey on FILENAME puts it in the update's WHERE clause even when the provider
        ' reports no key. Columns the provider already flags as keys stay keys and are added to
        ' the WHERE clause as well.
        Dim dataRowPk As DataRow = dtSrcDShmTmp.Rows.Find("FILENAME")
        ' A table without a FILENAME column is left exactly as the provider described it.
        If dataRowPk IsNot Nothing Then dataRowPk.Item("IsKey") = True
        Return dtSrcDShmTmp
    End Function
    ''' <summary>
    ''' Builds a command whose parameters are typed from the schema rows. A name in aryPara that is
    ''' not in the schema adds no parameter, and later SetCmdParaValue calls with that name then set
    ''' nothing.
    ''' </summary>
    Private Function CreateCmd(ByRef dbDc As BrariTro.BrariTroCls, ByRef dbCnn As DbConnection, ByRef dtSchema As DataTable, strSql As String, ParamArray aryPara As String()) As DbCommand
        ' The command belongs to dbCnn. dbDc supplies only the factory used to build
        ' provider-specific parameters.
        Dim dbCmd As DbCommand = dbCnn.CreateCommand
        ' Parameters are added in the order the names are passed. Names missing from dtSchema are
        ' skipped without any message.
        For Each key As String In aryPara
            Dim DataRow As DataRow = dtSchema.Rows.Find(key)
            If DataRow IsNot Nothing Then
                ' Each parameter is typed from its schema row: the .NET type name from DataType,
                ' such as System.String, and the size from ColumnSize. SetCmdParaValue and
                ' SetCmdParaValues later find the parameter by SourceColumn, not by ParameterName.
                dbCmd.Parameters.Add(BrariTro.clsDbPf.CreateParameter(dbDc.Pf, DataRow("ColumnName"), DataRow("DataType").ToString, DataRow("ColumnSize")))
            End If
        Next
        dbCmd.CommandText = strSql
        ' CommandFix runs last in all three builders, once the text and every parameter are in
        ' place.
        BrariTro.clsDbPf.CommandFix(dbCmd)
        Return dbCmd
    End Function
    Private Function CreateCmdInsert(ByRef dbDc As BrariTro.BrariTroCls, ByRef dbCnn As DbConnection, ByRef dtSchema As DataTable, ByRef dtSchemaSrc As DataTable, strTable As String) As DbCommand
        Dim dbCmd As DbCommand = dbCnn.CreateCommand
        Dim lstFields As New List(Of String)
        Dim lstParameter As New List(Of String)
        ' The destination schema drives the loop, so columns appear in destination order. The
        ' source schema only decides whether a column is included.
        For Each dr As DataRow In dtSchema.Rows
            If dtSchemaSrc.Rows.Find(dr("ColumnName")) IsNot Nothing Then
                lstFields.Add(dr("ColumnName"))
                lstParameter.Add("@" & dr("ColumnName"))
                dbCmd.Parameters.Add(BrariTro.clsDbPf.CreateParameter(dbDc.Pf, dr("ColumnName"), dr("DataType").ToString, dr("ColumnSize")))
            End If
        Next
        ' With FILENAME and MACHINE as the shared columns, the text becomes INSERT INTO NCDATA
        ' (FILENAME, MACHINE) VALUES (@FILENAME, @MACHINE).
        dbCmd.CommandText = String.Format("INSERT INTO {0} ({1}) VALUES ({2})", strTable, Join(lstFields.ToArray, ", "), Join(lstParameter.ToArray, ", "))
        BrariTro.clsDbPf.CommandFix(dbCmd)
        Return dbCmd
    End Function
    Private Function CreateCmdUpdate(ByRef dbDc As BrariTro.BrariTroCls, ByRef dbCnn As DbConnection, ByRef dtSchema As DataTable, ByRef dtSchemaSrc As DataTable, strTable As String) As DbCommand
        Dim dbCmd As DbCommand = dbCnn.CreateCommand
        Dim lstSet As New List(Of String)
        Dim lstWhere As New List(Of String)
        ' The two passes keep the parameters in the same order as the names in the text: first
        ' every non-key column for SET, then every key column for WHERE.
        For Each dr As DataRow In dtSchema.Rows
            If dtSchemaSrc.Rows.Find(dr("ColumnName")) IsNot Nothing Then
                If Not CBool(dr("IsKey")) Then
                    lstSet.Add(String.Format("{0}=@{0}", dr("ColumnName")))
                    dbCmd.Parameters.Add(BrariTro.clsDbPf.CreateParameter(dbDc.Pf, dr("ColumnName"), dr("DataType").ToString, dr("ColumnSize")))
                End If
            End If
        Next
        For Each dr As DataRow In dtSchema.Rows
            If dtSchemaSrc.Rows.Find(dr("ColumnName")) IsNot Nothing Then
                If CBool(dr("IsKey")) Then
                    lstWhere.Add(String.Format("{0}=@{0}", dr("ColumnName")))
                    dbCmd.Parameters.Add(BrariTro.clsDbPf.CreateParameter(dbDc.Pf, dr("ColumnName"), dr("DataType").ToString, dr("ColumnSize")))
                End If
            End If
        Next
        ' With FILENAME as the only key and MACHINE and DNCDATE shared, the text is UPDATE NCDATA
        ' SET MACHINE=@MACHINE, DNCDATE=@DNCDATE WHERE FILENAME=@FILENAME. The parameters are
        ' MACHINE, DNCDATE and FILENAME, in that order.
        dbCmd.CommandText = String.Format("UPDATE {0} SET {1} WHERE {2}", strTable, Join(lstSet.ToArray, ", "), Join(lstWhere.ToArray, " AND "))
        BrariTro.clsDbPf.CommandFix(dbCmd)
        Return dbCmd
    End Function
    ''' <summary>
    ''' Commands and schema tables are disposed before the connections are closed. The log is
    ''' disposed too, so DtLog cannot be used afterwards.
    ''' </summary>
    Private Sub ConnectionsClose()
        Try
            ' Each field is checked for Nothing, so this also works after a partial init, or after
            ' DbDcDstInitWithoutSrc, where only some commands exist.
            If _dbCmdDstMCnt IsNot Nothing Then _dbCmdDstMCnt.Dispose()
            If _dbCmdDstMIns IsNot Nothing Then _dbCmdDstMIns.Dispose()
            If _dbCmdMDstSel IsNot Nothing Then _dbCmdMDstSel.Dispose()
            If _dbCmdDstDCnt IsNot Nothing Then _dbCmdDstDCnt.Dispose()
            If _dbCmdDstDIns IsNot Nothing Then _dbCmdDstDIns.Dispose()
            If _dbCmdDstDUpd IsNot Nothing Then _dbCmdDstDUpd.Dispose()
            If _dbCmdDstDSel IsNot Nothing Then _dbCmdDstDSel.Dispose()
            If _dbCmdSrcDDel IsNot Nothing Then _dbCmdSrcDDel.Dispose()
            If _dbCmdSrcMSel IsNot Nothing Then _dbCmdSrcMSel.Dispose()
            If _dbCmdSrcDSel IsNot Nothing Then _dbCmdSrcDSel.Dispose()
            If _dbCmdSrcDUpdDncDate IsNot Nothing Then _dbCmdSrcDUpdDncDate.Dispose()
            If _dbCmdSrcDUpdDataArchive IsNot Nothing Then _dbCmdSrcDUpdDataArchive.Dispose()
            If _dbCmdSrcDUpdDataCommand IsNot Nothing Then _dbCmdSrcDUpdDataCommand.Dispose()
            If _DtSrcDShm IsNot Nothing Then _DtSrcDShm.Dispose()
            If _DtSrcMShm IsNot Nothing Then _DtSrcMShm.Dispose()
            If _DtDstDShm IsNot Nothing Then _DtDstDShm.Dispose()
            If _DtDstMShm IsNot Nothing Then _DtDstMShm.Dispose()
            If _dbCmdSrcL1Cnt IsNot Nothing Then _dbCmdSrcL1Cnt.Dispose()
            If _dbCmdSrcL1Sel IsNot Nothing Then _dbCmdSrcL1Sel.Dispose()
            If _dbCmdSrcL2Cnt IsNot Nothing Then _dbCmdSrcL2Cnt.Dispose()
            If _dbCmdSrcL2Sel IsNot Nothing Then _dbCmdSrcL2Sel.Dispose()
            If _dbCmdSrcNstPrtAsmCnt IsNot Nothing Then _dbCmdSrcNstPrtAsmCnt.Dispose()
            If _dbCmdSrcNstPrtAsmSel IsNot Nothing Then _dbCmdSrcNstPrtAsmSel.Dispose()
            If _dbCmdSrcNstPrtOrdCnt IsNot Nothing Then _dbCmdSrcNstPrtOrdCnt.Dispose()
            If _dbCmdSrcNstPrtOrdSel IsNot Nothing Then _dbCmdSrcNstPrtOrdSel.Dispose()
            If _dbCmdSrcNstPrtPrgCnt IsNot Nothing Then _dbCmdSrcNstPrtPrgCnt.Dispose()
            If _dbCmdSrcNstPrtPrgSel IsNot Nothing Then _dbCmdSrcNstPrtPrgSel.Dispose()
            If _dbCmdSrcNstAsmOrdCnt IsNot Nothing Then _dbCmdSrcNstAsmOrdCnt.Dispose()
            If _dbCmdSrcNstAsmOrdSel IsNot Nothing Then _dbCmdSrcNstAsmOrdSel.Dispose()
            If _dbCmdSrcNstAsmPrgCnt IsNot Nothing Then _dbCmdSrcNstAsmPrgCnt.Dispose()
            If _dbCmdSrcNstAsmPrgSel IsNot Nothing Then _dbCmdSrcNstAsmPrgSel.Dispose()
            If _dbCmdSrcNstOrdPrgCnt IsNot Nothing Then _dbCmdSrcNstOrdPrgCnt.Dispose()
            If _dbCmdSrcNstOrdPrgSel IsNot Nothing Then _dbCmdSrcNstOrdPrgSel.Dispose()
            If _DtSrcL1Shm IsNot Nothing Then _DtSrcL1Shm.Dispose()
            If _DtSrcL2Shm IsNot Nothing Then _DtSrcL2Shm.Dispose()
            If _DtSrcNstAsmShm IsNot Nothing Then _DtSrcNstAsmShm.Dispose()
            If _DtSrcNstOrdShm IsNot Nothing Then _DtSrcNstOrdShm.Dispose()
            If _DtSrcNstPrtShm IsNot Nothing Then _DtSrcNstPrtShm.Dispose()
            ' Both connections are closed only after all of their commands and schema tables have
            ' been disposed.
            If _DbCnnSrc IsNot Nothing Then _DbCnnSrc.Close()
            If _DbCnnSrc IsNot Nothing Then _DbCnnSrc.Dispose()
            If _DbCnnDst IsNot Nothing Then _DbCnnDst.Close()
            If _DbCnnDst IsNot Nothing Then _DbCnnDst.Dispose()
            If _dtLog IsNot Nothing Then _dtLog.Dispose()
        Catch ex As Exception
            Throw
        End Try
    End Sub
    Public Sub Dispose() Implements IClsDataExchange.Dispose, IDisposable.Dispose
        ' Dispose(True) releases the commands, schemas, connections and log, and then drops every
        ' reference.
        Dispose(True)
        System.GC.SuppressFinalize(Me)
    End Sub
    ''' <summary>
    ''' The fields are cleared even when disposing is False, so the instance cannot be used again
    ''' after either path.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Only the disposing path touches other objects. The clearing below runs on both paths.
        If disposing Then
            Try
                ConnectionsClose()
            Catch ex As Exception
                Throw
            End Try
        End If
        ' After this point every command field is Nothing, so any export or import method called
        ' later fails on its first command.
        _DbDcSrc = Nothing
        _DbCnnSrc = Nothing
        _DbDcDst = Nothing
        _DbCnnDst = Nothing
        _strDstDir = Nothing
        _dbCmdDstMCnt = Nothing
        _dbCmdDstMIns = Nothing
        _dbCmdMDstSel = Nothing
        _dbCmdDstDCnt = Nothing
        _dbCmdDstDIns = Nothing
        _dbCmdDstDUpd = Nothing
        _dbCmdDstDSel = Nothing
        _dbCmdSrcDDel = Nothing
        _dbCmdSrcMSel = Nothing
        _dbCmdSrcDSel = Nothing
        _dbCmdSrcDUpdDncDate = Nothing
        _dbCmdSrcDUpdDataArchive = Nothing
        _dbCmdSrcDUpdDataCommand = Nothing
        _DtSrcDShm = Nothing
        _DtSrcMShm = Nothing
        _DtDstDShm = Nothing
        _DtDstMShm = Nothing
        _lstDstM = Nothing
        _dtLog = Nothing
        _dbCmdSrcL1Cnt = Nothing
        _dbCmdSrcL1Sel = Nothing
        _dbCmdSrcL2Cnt = Nothing
        _dbCmdSrcL2Sel = Nothing
        _dbCmdSrcNstPrtAsmCnt = Nothing
        _dbCmdSrcNstPrtAsmSel = Nothing
        _dbCmdSrcNstPrtOrdCnt = Nothing
        _dbCmdSrcNstPrtOrdSel = Nothing
        _dbCmdSrcNstPrtPrgCnt = Nothing
        _dbCmdSrcNstPrtPrgSel = Nothing
        _dbCmdSrcNstAsmOrdCnt = Nothing
        _dbCmdSrcNstAsmOrdSel = Nothing
        _dbCmdSrcNstAsmPrgCnt = Nothing
        _dbCmdSrcNstAsmPrgSel = Nothing
        _dbCmdSrcNstOrdPrgCnt = Nothing
        _dbCmdSrcNstOrdPrgSel = Nothing
        _DtSrcL1Shm = Nothing
        _DtSrcL2Shm = Nothing
        _DtSrcNstAsmShm = Nothing
        _DtSrcNstOrdShm = Nothing
        _DtSrcNstPrtShm = Nothing
    End Sub

    Private _dbCmdDstMCnt As DbCommand
    Private _dbCmdDstMIns As DbCommand
    Private _dbCmdMDstSel As DbCommand
    Private _dbCmdDstDCnt As DbCommand
    Private _dbCmdDstDIns As DbCommand
    Private _dbCmdDstDUpd As DbCommand
    Private _dbCmdDstDSel As DbCommand
    Private _dbCmdSrcMSel As DbCommand
    Private _dbCmdSrcDSel As DbCommand
    Private _dbCmdSrcDDel As DbCommand
    Private _dbCmdSrcDUpdDncDate As DbCommand
    Private _dbCmdSrcDUpdDataArchive As DbCommand
    Private _dbCmdSrcDUpdDataCommand As DbCommand
    Private _DtSrcDShm As DataTable
    Private _DtSrcMShm As DataTable
    Private _DtDstDShm As DataTable
    Private _DtDstMShm As DataTable

    Private _DtSrcL1Shm As DataTable
    Private _DtSrcL2Shm As DataTable
    Private _DtSrcNstAsmShm As DataTable
    Private _DtSrcNstOrdShm As DataTable
    Private _DtSrcNstPrtShm As DataTable

    Private _dbCmdSrcL1Cnt As DbCommand
    Private _dbCmdSrcL1Sel As DbCommand
    Private _dbCmdSrcL2Cnt As DbCommand
    Private _dbCmdSrcL2Sel As DbCommand


    Private _dbCmdSrcNstPrtAsmCnt As DbCommand
    Private _dbCmdSrcNstPrtAsmSel As DbCommand
    Private _dbCmdSrcNstPrtOrdCnt As DbCommand
    Private _dbCmdSrcNstPrtOrdSel As DbCommand
    Private _dbCmdSrcNstPrtPrgCnt As DbCommand
    Private _dbCmdSrcNstPrtPrgSel As DbCommand
    Private _dbCmdSrcNstAsmOrdCnt As DbCommand
    Private _dbCmdSrcNstAsmOrdSel As DbCommand
    Private _dbCmdSrcNstAsmPrgCnt As DbCommand
    Private _dbCmdSrcNstAsmPrgSel As DbCommand
    Private _dbCmdSrcNstOrdPrgCnt As DbCommand
    Private _dbCmdSrcNstOrdPrgSel As DbCommand
    ''' <summary>
    ''' Stored settings override the field initializers. With nothing stored, DataReleased and
    ''' DataArchive end up False and NstRecordDeleteMode ends up NstOff.
    ''' </summary>
    Public Sub New()
        ' CancelAll starts False only here. Because nothing else resets it, clearing a cancel
        ' needs a new instance.
        _cancelAll = False
        _overWriteIterate = False
        _overWrite = False
        _errIterate = False
        _errIgnore = False
        _lstDstM = New List(Of String)
        _dtLog = New clsDtLog
        ' The user and workstation identify this session in the lock checks, and locks carrying
        ' the same pair are ignored.
        _strUserId = EvteVik.EvteVik.Username
        _strWsId = Environment.MachineName
        ' Each setting is read through clsGlobal.StA with a default that applies when nothing is
        ' stored. The result is then converted to the type of its field.
        _intDirDepth = CInt(clsGlobal.StA("FileSearchDepth", -1))
        _intPrimaryKeyCharacterCasing = CType(clsGlobal.StA("PrimaryKeyCharacterCasing", CharacterCasing.Normal), CharacterCasing)
        _bolDataReleased = CBool(clsGlobal.StA("DataReleased", False))
        _bolDataArchive = CBool(clsGlobal.StA("DataArchive", False))
        _intNstRecordDeleteMode = CType(clsGlobal.StA("NstRecordDeleteMode", clsPGAllUsersSettings.enumNstMode.NstOff), clsPGAllUsersSettings.enumNstMode)
    End Sub
    Private _cancelAll As Boolean
    ''' <summary>
    ''' Only ever sets bolErr to True, never back to False, so callers can chain several checks on
    ''' one flag. Only the first lock found is logged, and the count query avoids opening a reader
    ''' when there is none.
    ''' </summary>
    Private Sub CheckFileLockSrc(strFilename As String, ByRef bolErr As Boolean)
        ' All three parameters are set on every call, because the command object is reused for
        ' every record and would otherwise keep the previous record's values.
        SetCmdParaValue(_dbCmdSrcL1Cnt, "FILENAME", strFilename)
        SetCmdParaValue(_dbCmdSrcL1Cnt, "WSID", _strWsId)
        SetCmdParaValue(_dbCmdSrcL1Cnt, "USERID", _strUserId)
        ' The count decides whether a reader is opened at all. A lock held only by this user and
        ' workstation pair counts as zero.
        Dim lngCount As Integer = CInt(_dbCmdSrcL1Cnt.ExecuteScalar)
        If lngCount > 0 Then
            SetCmdParaValue(_dbCmdSrcL1Sel, "FILENAME", strFilename)
            SetCmdParaValue(_dbCmdSrcL1Sel, "WSID", _strWsId)
            SetCmdParaValue(_dbCmdSrcL1Sel, "USERID", _strUserId)
            Dim dbDr As DbDataReader = _dbCmdSrcL1Sel.ExecuteReader()
            ' Only the first row is used. It sets bolErr and logs who holds the lock and since
            ' when, and then the loop exits.
            While dbDr.Read
                bolErr = True
                _dtLog.Add(strFilename, clsGlobal.Rm.GetString("Msg_FileLock", "Der Datensatz {0} wird bearbeitet vom Benutzer: {1} am Arbeitsplatz: {2} seit: {3}!",
                       New Object() {strFilename, dbDr("USERID").ToString, dbDr("WSID").ToString, dbDr("DATEID").ToString}))
                Exit While
            End While
            ' The reader is closed before the next command runs on the same source connection.
            dbDr.Close()
        End If
    End Sub
    ''' <summary>
    ''' Same as CheckFileLockSrc, but for a lock on a file path, here the job file. The message is
    ''' logged under the record name so LogToKey returns it together with the record's other
    ''' messages.
    ''' </summary>
    Private Sub CheckFileLockTaskIdSrc(strFilename As String, strPath As String, ByRef bolErr As Boolean)
        ' PATH carries the job file path, not the record name.
        SetCmdParaValue(_dbCmdSrcL2Cnt, "PATH", strPath)
        SetCmdParaValue(_dbCmdSrcL2Cnt, "WSID", _strWsId)
        SetCmdParaValue(_dbCmdSrcL2Cnt, "USERID", _strUserId)
        Dim lngCount As Integer = CInt(_dbCmdSrcL2Cnt.ExecuteScalar)
        If lngCount > 0 Then
            SetCmdParaValue(_dbCmdSrcL2Sel, "PATH", strPath)
            SetCmdParaValue(_dbCmdSrcL2Sel, "WSID", _strWsId)
            SetCmdParaValue(_dbCmdSrcL2Sel, "USERID", _strUserId)
            Dim dbDr As DbDataReader = _dbCmdSrcL2Sel.ExecuteReader()
            While dbDr.Read
                bolErr = True
                _dtLog.Add(strFilename, clsGlobal.Rm.GetString("Msg_FileLockProcessId", "Die Datei {0} wird bearbeitet vom Benutzer: {1} am Arbeitsplatz: {2} seit: {3}!",
                           New Object() {strPath, dbDr("USERID").ToString, dbDr("WSID").ToString, dbDr("DATEID").ToString}))
                Exit While
            End While
            dbDr.Close()
        End If
    End Sub
    ''' <summary>
    ''' Copies the record's files whose extensions match strExpFileExts into strDstDir. A lock does
    ''' not return early here: it sets bolErr, the extension check can still log its own message,
    ''' and the directory check and the copy are then skipped.
    ''' </summary>
    Public Function ExportFilesToDir(strFilename As String, objMyTask As MyTask, pce As LorvotroProgressChangedEventArgs) As Boolean Implements IClsDataExchange.ExportFilesToDir
        ' Missing rows, locks and missing settings go to the log and make the method return False.
        ' Database and other unexpected exceptions are rethrown by the outer catch.
        Try
            ' Check if Filelock Process Src 
            _bolDrSrcUpd = False
            Dim bolErr As Boolean = False
            ' "Filename" reaches the FILENAME parameter because SetCmdParaValue compares names
            ' without regard to case.
            SetCmdParaValue(_dbCmdSrcDSel, "Filename", strFilename)
            Dim dtSrcD As New DataTable
            ' The whole result is loaded, but only row 0 is used below.
            dtSrcD.Load(_dbCmdSrcDSel.ExecuteReader())
            If dtSrcD.Rows.Count = 0 Then
                bolErr = True
                _dtLog.Add(strFilename, clsGlobal.Rm.GetString("Msg_DtRowDMissingSrc", "Datensatz '{0}' fehlt in der Quell-Datenbank!", New Object() {strFilename}))
            End If
            ' Returns early because the machine lookup below needs row 0.
            If bolErr Then Return False

            ' The record's MACHINE value selects the machine row, which CamData needs for its
            ' directories.
            Dim strSrcM As String = dtSrcD.Rows(0).Item("Machine")
            SetCmdParaValue(_dbCmdSrcMSel, "Machine", strSrcM)
            Dim dtSrcM As New DataTable
            dtSrcM.Load(_dbCmdSrcMSel.ExecuteReader())
            If dtSrcM.Rows.Count = 0 Then
                bolErr = True
                _dtLog.Add(strFilename, clsGlobal.Rm.GetString("Msg_DtRowMMissingSrc", "Maschine '{0}' fehlt in der Quell-Datenbank!", New Object() {strFilename}))
            End If
            If bolErr Then Return False
            ' The result stays in bolErr and the method does not return here, so CamData is still
            ' built and the task lock is checked too.
            CheckFileLockSrc(strFilename, bolErr)
            ' CamData combines the NCDATA and MACHINE rows. GetFile, NcDataType, Filename and the
            ' directories used below all come from it.
            Dim objCamData As New JalleLia.CamData(clsGlobal.Country, dtSrcD.Rows(0), dtSrcM.Rows(0))
            ' Check if Filelock Process TaskID Src
            Dim strPath As String = objCamData.GetFile("FullFileJob")
            CheckFileLockTaskIdSrc(strFilename, strPath, bolErr)

            Dim CamDataType As JalleLia.enumCamDataType = objCamData.NcDataType
            ' This check runs even when a lock was found, so one record can log both a lock
            ' message and a missing-extension message.
            If _strExpFileExts.Length = 0 Then
                bolErr = True
                _dtLog.Add(objCamData.Filename, clsGlobal.Rm.GetString("Msg_ExpFileExtsMissing", "Exportdateierweiterungen fehlen!"))
            End If
            If Not bolErr Then
                ' Skipped when any earlier check failed, so no folder is created for a refused
                ' record.
                If _strDstDir.Length = 0 Then
                    bolErr = True
                    _dtLog.Add(objCamData.Filename, clsGlobal.Rm.GetString("Msg_DirMissing", "Verzeichnis fehlt!"))
                ElseIf Not Directory.Exists(_strDstDir) Then
                    Try
                        ' CreateDirectory also creates any missing parent folders. A failure, such
                        ' as an invalid path, is logged as the exception message.
                        Directory.CreateDirectory(_strDstDir)
                    Catch ex As Exception
                        bolErr = True
                        _dtLog.Add(objCamData.Filename, ex.Message.ToString)
                    End Try
                End If
            End If
            If Not bolErr Then
                ' The search depth and search mode come from clsGlobal. The task and progress
                ' arguments are passed on to the file search.
                Dim objCamFiles As New CamFiles(objCamData, clsGlobal.Depth, clsGlobal.FileSearchMode, objMyTask, pce)
                ' Files are filtered by strExpFileExts and then turned into copy jobs toward
                ' strDstDir in the intDatStructurMode layout.
                Dim dicFiles As Dictionary(Of String, CamFile) = objCamFiles.GetdicFileLike(_strExpFileExts)
                Dim lst As List(Of List(Of String)) = objCamFiles.GetCamFilesCopyToDir(dicFiles, _strDstDir, _intDatStructurMode)
                Dim lstFilesOverWrite As New List(Of String)
                ' The copy flags are passed on unchanged. lstFilesOverWrite starts empty and only
                ' FilesCopy fills it.
                Dim status As enumCamIoStatus = EvteVik.EvteVik.FilesCopy(lst, _overWriteIterate, _overWrite, _errIterate, _errIgnore, lstFilesOverWrite, Nothing)
                ' Success is judged by the list FilesCopy fills, not by its status. Any entry
                ' fails the record and is logged one per line.
                bolErr = lstFilesOverWrite.Count <> 0
                If bolErr Then _dtLog.Add(objCamData.Filename, String.Join(vbCrLf, lstFilesOverWrite.ToArray))
                ' Cancel is recorded on the instance so the caller can stop the whole run through
                ' CancelAll. This record still returns according to its own bolErr.
                If status = enumCamIoStatus.Cancel Then _cancelAll = True
                lst = Nothing
            End If
            objCamData = Nothing
            ' Returns True only when every check passed and the copy left lstFilesOverWrite empty.
            Return Not bolErr
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' NC variant: the extensions and the target folder come from the record itself
    ''' (NcExportFileExtensions, DirNcExport). Archived or unreleased records are refused depending
    ''' on the DataArchive and DataReleased settings. After a clean copy the source row gets DNCDATE
    ''' set to now.
    ''' </summary>
    Public Function ExportFilesToDirNc(strFilename As String, objMyTask As MyTask, pce As LorvotroProgressChangedEventArgs) As Boolean Implements IClsDataExchange.ExportFilesToDirNc
        ' Follows ExportFilesToDir up to the lock checks. The differences are where the extensions
        ' and the target folder come from, the archive and release checks, and the DNC date stamp
        ' at the end.
        Try
            ' Check if Filelock Process Src 
            _bolDrSrcUpd = False
            Dim bolErr As Boolean = False
            SetCmdParaValue(_dbCmdSrcDSel, "Filename", strFilename)
            Dim dtSrcD As New DataTable
            dtSrcD.Load(_dbCmdSrcDSel.ExecuteReader())
            If dtSrcD.Rows.Count = 0 Then
                bolErr = True
                _dtLog.Add(strFilename, clsGlobal.Rm.GetString("Msg_DtRowDMissingSrc", "Datensatz '{0}' fehlt in der Quell-Datenbank!", New Object() {strFilename}))
            End If
            If bolErr Then Return False

            Dim strSrcM As String = dtSrcD.Rows(0).Item("Machine")
            SetCmdParaValue(_dbCmdSrcMSel, "Machine", strSrcM)
            Dim dtSrcM As New DataTable
            dtSrcM.Load(_dbCmdSrcMSel.ExecuteReader())
            If dtSrcM.Rows.Count = 0 Then
                bolErr = True
                _dtLog.Add(strFilename, clsGlobal.Rm.GetString("Msg_DtRowMMissingSrc", "Maschine '{0}' fehlt in der Quell-Datenbank!", New Object() {strFilename}))
            End If
            If bolErr Then Return False
            CheckFileLockSrc(strFilename, bolErr)

            Dim objCamData As New JalleLia.CamData(clsGlobal.Country, dtSrcD.Rows(0), dtSrcM.Rows(0))
            ' Check if Filelock Process TaskID Src
            Dim strPath As String = objCamData.GetFile("FullFileJob")
            CheckFileLockTaskIdSrc(strFilename, strPath, bolErr)

            Dim CamDataType As JalleLia.enumCamDataType = objCamData.NcDataType
            ' A record without NcExportFileExtensions yields "" and is refused with its own
            ' message.
            Dim strExportFileExts As String = CStr(objCamData.GetVal("NcExportFileExtensions", ""))
            If strExportFileExts.Length = 0 Then
                bolErr = True
                _dtLog.Add(objCamData.Filename, clsGlobal.Rm.GetString("Msg_NcExpFileExtsMissing", "NC Exportdateierweiterungen fehlen!"))
            End If
            ' With the DataArchive setting on, any non-zero DataArchive value refuses the record.
            ' With DataReleased on, a Released value of 0 refuses it.
            If _bolDataArchive AndAlso CInt(objCamData.GetVal("DataArchive", 0)) <> 0 Then
                bolErr = True
                _dtLog.Add(objCamData.Filename, clsGlobal.Rm.GetString("Msg_DataArchive", "Datensatz ist {0}!", New Object() {clsGlobal.GetLayColCaption("DataArchive")}))
            End If
            If _bolDataReleased AndAlso (CInt(objCamData.GetVal("Released", 0)) = 0) Then
                bolErr = True
                _dtLog.Add(objCamData.Filename, clsGlobal.Rm.GetString("Msg_DataReleased", "Datensatz ist nicht freigegeben!"))
            End If
            If Not bolErr Then
                ' Each record can name its own export folder, so the folder is checked and created
                ' again for every record.
                If objCamData.DirNcExport.Length = 0 Then
                    bolErr = True
                    _dtLog.Add(objCamData.Filename, clsGlobal.Rm.GetString("Msg_DirMissing", "Verzeichnis fehlt!"))
                ElseIf Not Directory.Exists(objCamData.DirNcExport) Then
                    Try
                        Directory.CreateDirectory(objCamData.DirNcExport)
                    Catch ex As Exception
                        bolErr = True
                        _dtLog.Add(objCamData.Filename, ex.Message.ToString)
                    End Try
                End If
            End If
            If Not bolErr Then
                Dim objCamFiles As New CamFiles(objCamData, clsGlobal.Depth, clsGlobal.FileSearchMode, objMyTask, pce)
                ' This method uses GetdicFileLikeNotZip, where ExportFilesToDir uses
                ' GetdicFileLike.
                Dim dicFiles As Dictionary(Of String, CamFile) = objCamFiles.GetdicFileLikeNotZip(strExportFileExts)
                Dim lst As List(Of List(Of String)) = objCamFiles.GetCamFilesCopyToDir(dicFiles, objCamData.DirNcExport, _intDatStructurMode)
                Dim lstFilesOverWrite As New List(Of String)
                Dim status As enumCamIoStatus = EvteVik.EvteVik.FilesCopy(lst, _overWriteIterate, _overWrite, _errIterate, _errIgnore, lstFilesOverWrite, Nothing)
                bolErr = lstFilesOverWrite.Count <> 0
                If bolErr Then _dtLog.Add(objCamData.Filename, String.Join(vbCrLf, lstFilesOverWrite.ToArray))
                If status = enumCamIoStatus.Cancel Then _cancelAll = True
                lst = Nothing
            End If
            ' The date is stamped only when the copy ran and reported nothing, and never on a
            ' read-only source. If the update fails it is rolled back and the exception
            ' propagates, so the files stay copied but the date is not set.
            If (Not bolErr And Not _bolIsDbReadOnlySrc) Then
                ' Now is passed to SetCmdParaValue, which cuts it to whole seconds before it
                ' reaches the database.
                SetCmdParaValue(_dbCmdSrcDUpdDncDate, "DNCDATE", Now)
                SetCmdParaValue(_dbCmdSrcDUpdDncDate, "FILENAME", strFilename)
                ' The transaction is begun on the shared source connection and attached to this
                ' command for this one update only.
                _dbCmdSrcDUpdDncDate.Transaction = _DbCnnSrc.BeginTransaction
                Try
                    _dbCmdSrcDUpdDncDate.ExecuteNonQuery()
                    _dbCmdSrcDUpdDncDate.Transaction.Commit()
                    _bolDrSrcUpd = True
                Catch ex As Exception
                    _dbCmdSrcDUpdDncDate.Transaction.Rollback()
                    Throw
                End Try
            End If
            objCamData = Nothing
            Return Not bolErr
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Copies only the files named in lstSelFiles, always flat into DirNcExport using the Directory
    ''' structure, whatever intDatStructurMode says.
    ''' </summary>
    Public Function ExportSelFilesToDirNc(strFilename As String, ByRef lstSelFiles As List(Of String)) As Boolean Implements IClsDataExchange.ExportSelFilesToDirNc
        ' Takes no task or progress arguments. The file set comes from lstSelFiles instead of an
        ' extension search.
        Try
            ' Check if Filelock Process Src 
            _bolDrSrcUpd = False
            Dim bolErr As Boolean = False
            SetCmdParaValue(_dbCmdSrcDSel, "Filename", strFilename)
            Dim dtSrcD As New DataTable
            dtSrcD.Load(_dbCmdSrcDSel.ExecuteReader())
            If dtSrcD.Rows.Count = 0 Then
                bolErr = True
                _dtLog.Add(strFilename, clsGlobal.Rm.GetString("Msg_DtRowDMissingSrc", "Datensatz '{0}' fehlt in der Quell-Datenbank!", New Object() {strFilename}))
            End If
            If bolErr Then Return False

            Dim strSrcM As String = dtSrcD.Rows(0).Item("Machine")
            SetCmdParaValue(_dbCmdSrcMSel, "Machine", strSrcM)
            Dim dtSrcM As New DataTable
            dtSrcM.Load(_dbCmdSrcMSel.ExecuteReader())
            If dtSrcM.Rows.Count = 0 Then
                bolErr = True
                _dtLog.Add(strFilename, clsGlobal.Rm.GetString("Msg_DtRowMMissingSrc", "Maschine '{0}' fehlt in der Quell-Datenbank!", New Object() {strFilename}))
            End If
            If bolErr Then Return False
            CheckFileLockSrc(strFilename, bolErr)

            Dim objCamData As New JalleLia.CamData(clsGlobal.Country, dtSrcD.Rows(0), dtSrcM.Rows(0))
            ' Check if Filelock Process TaskID Src
            Dim strPath As String = objCamData.GetFile("FullFileJob")
            CheckFileLockTaskIdSrc(strFilename, strPath, bolErr)

            Dim CamDataType As JalleLia.enumCamDataType = objCamData.NcDataType
            ' The record's NC extensions are still required, even though the files come from
            ' lstSelFiles, because they decide below whether the date is stamped.
            Dim strExportFileExts As String = CStr(objCamData.GetVal("NcExportFileExtensions", ""))
            If strExportFileExts.Length = 0 Then
                bolErr = True
                _dtLog.Add(objCamData.Filename, clsGlobal.Rm.GetString("Msg_NcExpFileExtsMissing", "NC Exportdateierweiterungen fehlen!"))
            End If
            If _bolDataArchive AndAlso CInt(objCamData.GetVal("DataArchive", 0)) <> 0 Then
                bolErr = True
                _dtLog.Add(objCamData.Filename, clsGlobal.Rm.GetString("Msg_DataArchive", "Datensatz ist {0}!", New Object() {clsGlobal.GetLayColCaption("DataArchive")}))
            End If
            If _bolDataReleased AndAlso (CInt(objCamData.GetVal("Released", 0)) = 0) Then
                bolErr = True
                _dtLog.Add(objCamData.Filename, clsGlobal.Rm.GetString("Msg_DataReleased", "Datensatz ist nicht freigegeben!"))
            End If
            If Not bolErr Then
                If objCamData.DirNcExport.Length = 0 Then
                    bolErr = True
                    _dtLog.Add(objCamData.Filename, clsGlobal.Rm.GetString("Msg_DirMissing", "Verzeichnis fehlt!"))
                Else
                    Try
                        ' CreateDirectory does nothing when the folder already exists, so no
                        ' Exists test is needed.
                        Directory.CreateDirectory(objCamData.DirNcExport)
                    Catch ex As Exception
                        bolErr = True
                        _dtLog.Add(objCamData.Filename, ex.Message.ToString)
                    End Try
                End If
            End If
            Dim bolExit As Boolean = False
            If Not bolErr Then
                ' Built without task and progress arguments, so this file lookup has nothing to
                ' report progress to.
                Dim objCamFiles As New CamFiles(objCamData, clsGlobal.Depth, clsGlobal.FileSearchMode)
                ' Only files whose names appear in lstSelFiles are kept.
                Dim dicFiles As Dictionary(Of String, CamFile) = objCamFiles.GetdicFileInList(lstSelFiles)
                ' The DNC date is stamped only if at least one selected file has an NC export
                ' extension. Copying only other files leaves DNCDATE untouched.
                bolExit = (CamFiles.GetdicFileLikeFromDic(dicFiles, strExportFileExts).Count <> 0)
                Dim lst As List(Of List(Of String)) = objCamFiles.GetCamFilesCopyToDir(dicFiles, objCamData.DirNcExport, JalleLia.enumCamDatStructurMode.DirDatNc)
                Dim lstFilesOverWrite As New List(Of String)
                Dim status As enumCamIoStatus = EvteVik.EvteVik.FilesCopy(lst, _overWriteIterate, _overWrite, _errIterate, _errIgnore, lstFilesOverWrite, Nothing)
                bolErr = lstFilesOverWrite.Count <> 0
                If bolErr Then _dtLog.Add(objCamData.Filename, String.Join(vbCrLf, lstFilesOverWrite.ToArray))
                If status = enumCamIoStatus.Cancel Then _cancelAll = True
                lst = Nothing
            End If
            ' Example: two selected files are copied, and only the first matches the record's NC
            ' extensions. bolExit is True, so DNCDATE is stamped. Selecting only the second file
            ' copies it but leaves DNCDATE as it was.
            If (Not bolErr And bolExit And Not _bolIsDbReadOnlySrc) Then
                SetCmdParaValue(_dbCmdSrcDUpdDncDate, "DNCDATE", Now)
                SetCmdParaValue(_dbCmdSrcDUpdDncDate, "FILENAME", strFilename)
                _dbCmdSrcDUpdDncDate.Transaction = _DbCnnSrc.BeginTransaction
                Try
                    _dbCmdSrcDUpdDncDate.ExecuteNonQuery()
                    _dbCmdSrcDUpdDncDate.Transaction.Commit()
                    _bolDrSrcUpd = True
                Catch ex As Exception
                    _dbCmdSrcDUpdDncDate.Transaction.Rollback()
                    Throw
                End Try
            End If
            objCamData = Nothing
            Return Not bolErr
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Database-to-database export under the source keys, optionally followed by archiving,
    ''' commenting or deleting the source. It is not part of IClsDataExchange; ExportToDb does the
    ''' same with column and machine mapping.
    ''' </summary>
    Public Function ExportToDbOrginal(strFilename As String, objMyTask As MyTask, pce As LorvotroProgressChangedEventArgs) As Boolean
        ' The source row is read, checked for locks and nesting references, and written to the
        ' destination under its own keys. Then the files are copied, and the source is archived,
        ' commented or deleted according to intExpMode.
        Try
            ' Check if Filelock Process Src 
            _bolDrSrcUpd = False
            _bolDrSrcDel = False
            _bolDrSrcFilesDel = False
            Dim bolErr As Boolean = False
            SetCmdParaValue(_dbCmdSrcDSel, "Filename", strFilename)
            Dim dtSrcD As New DataTable
            dtSrcD.Load(_dbCmdSrcDSel.ExecuteReader())
            If dtSrcD.Rows.Count = 0 Then
                bolErr = True
                _dtLog.Add(strFilename, clsGlobal.Rm.GetString("Msg_DtRowDMissingSrc", "Datensatz '{0}' fehlt in der Quell-Datenbank!", New Object() {strFilename}))
            End If
            If bolErr Then Return False

            Dim strSrcM As String = dtSrcD.Rows(0).Item("Machine")
            SetCmdParaValue(_dbCmdSrcMSel, "Machine", strSrcM)
            Dim dtSrcM As New DataTable
            dtSrcM.Load(_dbCmdSrcMSel.ExecuteReader())
            If dtSrcM.Rows.Count = 0 Then
                bolErr = True
                _dtLog.Add(strFilename, clsGlobal.Rm.GetString("Msg_DtRowMMissingSrc", "Maschine '{0}' fehlt in der Quell-Datenbank!", New Object() {strFilename}))
            End If
            If bolErr Then Return False
            CheckFileLockSrc(strFilename, bolErr)
            ' Unlike the folder exports, a lock ends the record here, before anything is written.
            If bolErr Then Return False

            ' CamData is built only after the record lock has passed, because its job file path is
            ' needed for the task lock check.
            Dim objCamData As New JalleLia.CamData(clsGlobal.Country, dtSrcD.Rows(0), dtSrcM.Rows(0))
            ' Check if Filelock Process TaskID Src
            Dim strPath As String = objCamData.GetFile("FullFileJob")
            CheckFileLockTaskIdSrc(strFilename, strPath, bolErr)
            If bolErr Then Return False

            ' The record type decides which nesting tables are searched, and it is later passed to
            ' NstPrgDelete.
            Dim CamDataType As JalleLia.enumCamDataType = objCamData.NcDataType
            ' The existing comment is captured now because the comment update later appends to
            ' this value, not to the current database content.
            Dim iniDataArchive As Integer = CInt(objCamData.GetVal("DataArchive", 0))
            Dim iniReleased As Integer = CInt(objCamData.GetVal("Released", 0))
            Dim strDataComment As String = CStr(objCamData.GetVal("DataComment", ""))

            ' The CamData is dropped once the type and values are captured. The CamData objects
            ' used later are built fresh from the rows.
            objCamData = Nothing

            ' A part, order or program that nesting records still reference is listed in the log,
            ' one tab-indented referencing name per row. A reference stops only DataCopyFilesMove and
            ' DataMoveFilesMove; other modes that are not DataCopyFilesCopy only log it. DataCopyFilesCopy skips the whole
            ' check.
            If _intExpMode <> IClsDataExchange.enumExpMode.DataCopyFilesCopy And _intNstRecordDeleteMode = clsPGAllUsersSettings.enumNstMode.NstOn Then
                ' An assembly (ZusammenBau) is searched for in NESTASM, NESTORD and NESTPRGPRT by
                ' the part-file columns. Auftrag checks NESTORD.ORDASMFILENAME and
                ' NESTPRGPRT.PRGASMFILENAME. Programm checks NESTPRGPRT.PRGORDFILENAME. Other
                ' types are not checked.
                If CamDataType = enumCamDataType.Asm Then
                    ' The record's own filename is the search value in each nesting column.
                    SetCmdParaValue(_dbCmdSrcNstPrtAsmCnt, "ASMPRTFILENAME", strFilename)
                    Dim intTmpCount As Integer = CInt(_dbCmdSrcNstPrtAsmCnt.ExecuteScalar)
                    ' The count runs first so no reader is opened when nothing refers to the
                    ' record.
                    If intTmpCount > 0 Then
                        ' Filter used in Nst-Table as part kzasmpartfilename
                        _dtLog.Add(strFilename, clsGlobal.Rm.GetString("Msg_NstRelAsm", "Zusammenbau"))
                        SetCmdParaValue(_dbCmdSrcNstPrtAsmSel, "ASMPRTFILENAME", strFilename)
                        Dim dbDr As DbDataReader = _dbCmdSrcNstPrtAsmSel.ExecuteReader
                        While dbDr.Read
                            If _intExpMode = IClsDataExchange.enumExpMode.DataCopyFilesMove Or _intExpMode = IClsDataExchange.enumExpMode.DataMoveFilesMove Then bolErr = True
                            ' Example: part P100, used by assemblies A1 and A2, logs the
                            ' Msg_NstRelAsm text, then a tab plus A1 and a tab plus A2, all under
                            ' key P100.
                            _dtLog.Add(strFilename, vbTab & dbDr.GetString(0))
                        End While
                        ' Each reader is closed before the next count runs on the same source
                        ' connection.
                        dbDr.Close()
                    End If
                    SetCmdParaValue(_dbCmdSrcNstPrtOrdCnt, "ORDPRTFILENAME", strFilename)
                    intTmpCount = CInt(_dbCmdSrcNstPrtOrdCnt.ExecuteScalar)
                    If intTmpCount > 0 Then
                        ' Filter used in Nst-Table as part kzordpartfilename
                        _dtLog.Add(strFilename, clsGlobal.Rm.GetString("Msg_NstRelOrd", "Auftrag"))
                        SetCmdParaValue(_dbCmdSrcNstPrtOrdSel, "ORDPRTFILENAME", strFilename)
                        Dim dbDr As DbDataReader = _dbCmdSrcNstPrtOrdSel.ExecuteReader
                        While dbDr.Read
                            If _intExpMode = IClsDataExchange.enumExpMode.DataCopyFilesMove Or _intExpMode = IClsDataExchange.enumExpMode.DataMoveFilesMove Then bolErr = True
                            _dtLog.Add(strFilename, vbTab & dbDr.GetString(0))
                        End While
                        dbDr.Close()
                    End If
                    SetCmdParaValue(_dbCmdSrcNstPrtPrgCnt, "PRGPRTFILENAME", strFilename)
                    intTmpCount = CInt(_dbCmdSrcNstPrtPrgCnt.ExecuteScalar)
                    If intTmpCount > 0 Then
                        ' Filter used in Nst-Table as part kzprgfilename
                        _dtLog.Add(strFilename, clsGlobal.Rm.GetString("Msg_NstRelPrg", "Programm"))
                        SetCmdParaValue(_dbCmdSrcNstPrtPrgSel, "PRGPRTFILENAME", strFilename)
                        Dim dbDr As DbDataReader = _dbCmdSrcNstPrtPrgSel.ExecuteReader
                        While dbDr.Read
                            If _intExpMode = IClsDataExchange.enumExpMode.DataCopyFilesMove Or _intExpMode = IClsDataExchange.enumExpMode.DataMoveFilesMove Then bolErr = True
                            _dtLog.Add(strFilename, vbTab & dbDr.GetString(0))
                        End While
                        dbDr.Close()
                    End If

                ElseIf CamDataType = enumCamDataType.Ord Then
                    SetCmdParaValue(_dbCmdSrcNstAsmOrdCnt, "ORDASMFILENAME", strFilename)
                    Dim intTmpCount As Integer = CInt(_dbCmdSrcNstAsmOrdCnt.ExecuteScalar)
                    If intTmpCount > 0 Then
                        ' Filter used in Nst-Table as part kzordpartfilename
                        _dtLog.Add(strFilename, clsGlobal.Rm.GetString("Msg_NstRelOrd", "Auftrag"))
                        SetCmdParaValue(_dbCmdSrcNstAsmOrdSel, "ORDASMFILENAME", strFilename)
                        Dim dbDr As DbDataReader = _dbCmdSrcNstAsmOrdSel.ExecuteReader
                        While dbDr.Read
                            If _intExpMode = IClsDataExchange.enumExpMode.DataCopyFilesMove Or _intExpMode = IClsDataExchange.enumExpMode.DataMoveFilesMove Then bolErr = True
                            _dtLog.Add(strFilename, vbTab & dbDr.GetString(0))
                        End While
                        dbDr.Close()
                    End If
                    SetCmdParaValue(_dbCmdSrcNstAsmPrgCnt, "PRGASMFILENAME", strFilename)
                    intTmpCount = CInt(_dbCmdSrcNstAsmPrgCnt.ExecuteScalar)
                    If intTmpCount > 0 Then
                        ' Filter used in Nst-Table as part kzprgfilename
                        _dtLog.Add(strFilename, clsGlobal.Rm.GetString("Msg_NstRelPrg", "Programm"))
                        SetCmdParaValue(_dbCmdSrcNstAsmPrgSel, "PRGASMFILENAME", strFilename)
                        Dim dbDr As DbDataReader = _dbCmdSrcNstAsmPrgSel.ExecuteReader
                        While dbDr.Read
                            If _intExpMode = IClsDataExchange.enumExpMode.DataCopyFilesMove Or _intExpMode = IClsDataExchange.enumExpMode.DataMoveFilesMove Then bolErr = True
                            _dtLog.Add(strFilename, vbTab & dbDr.GetString(0))
                        End While
                        dbDr.Close()
                    End If
                ElseIf CamDataType = enumCamDataType.Prg Then
                    SetCmdParaValue(_dbCmdSrcNstOrdPrgCnt, "PRGORDFILENAME", strFilename)
                    Dim intTmpCount As Integer = CInt(_dbCmdSrcNstOrdPrgCnt.ExecuteScalar)
                    If intTmpCount > 0 Then
                        ' Filter used in Nst-Table as part kzprgfilename
                        _dtLog.Add(strFilename, clsGlobal.Rm.GetString("Msg_NstRelPrg", "Programm"))
                        SetCmdParaValue(_dbCmdSrcNstOrdPrgSel, "PRGORDFILENAME", strFilename)
                        Dim dbDr As DbDataReader = _dbCmdSrcNstOrdPrgSel.ExecuteReader
                        While dbDr.Read
                            If _intExpMode = IClsDataExchange.enumExpMode.DataCopyFilesMove Or _intExpMode = IClsDataExchange.enumExpMode.DataMoveFilesMove Then bolErr = True
                            _dtLog.Add(strFilename, vbTab & dbDr.GetString(0))
                        End While
                        dbDr.Close()
                    End If
                End If
            End If
            ' Every reference has been logged before this return, so the log lists all of them
            ' even when the record stops.
            If bolErr Then Return False

            ' strFilenameSrc keeps the name as it was read. The recasing below changes
            ' strFilename, and the source-side updates and delete must still find the original
            ' row.
            Dim strFilenameSrc As String = strFilename
            ' ### Adjust Character Casing
            If _intPrimaryKeyCharacterCasing = CharacterCasing.Lower Then
                ' Recasing changes both the local names and the loaded rows, so the counts, the
                ' insert or update, and the read-backs all use the same case.
                strSrcM = strSrcM.ToLower
                strFilename = strFilename.ToLower
                dtSrcM.Rows(0)("MACHINE") = dtSrcM.Rows(0)("MACHINE").ToString.ToLower
                dtSrcD.Rows(0)("MACHINE") = dtSrcD.Rows(0)("MACHINE").ToString.ToLower
                dtSrcD.Rows(0)("FILENAME") = dtSrcD.Rows(0)("FILENAME").ToString.ToLower
                dtSrcD.Rows(0)("PROGRAMNUMBER") = dtSrcD.Rows(0)("PROGRAMNUMBER").ToString.ToLower
            ElseIf _intPrimaryKeyCharacterCasing = CharacterCasing.Upper Then
                strSrcM = strSrcM.ToUpper
                strFilename = strFilename.ToUpper
                dtSrcM.Rows(0)("MACHINE") = dtSrcM.Rows(0)("MACHINE").ToString.ToUpper
                dtSrcD.Rows(0)("MACHINE") = dtSrcD.Rows(0)("MACHINE").ToString.ToUpper
                dtSrcD.Rows(0)("FILENAME") = dtSrcD.Rows(0)("FILENAME").ToString.ToUpper
                dtSrcD.Rows(0)("PROGRAMNUMBER") = dtSrcD.Rows(0)("PROGRAMNUMBER").ToString.ToUpper
            End If

            ' Check if D was already INSERTED sometime in this Method before - just return true 
            SetCmdParaValue(_dbCmdDstDCnt, "Filename", strFilename)
            ' Counted with the recased filename.
            Dim intCountD As Integer = CInt(_dbCmdDstDCnt.ExecuteScalar)
            ' Pure Add is compared with =, so AddUpdate does not match here and moves on to the
            ' update branch further down.
            If intCountD = 1 And _intExpRowModeD = IClsDataExchange.enumExpRowModeD.Add Then
                _dtLog.Add(strFilename, clsGlobal.Rm.GetString("Msg_ExportToDbFilenameIsIgnore", "Dateiname: '{0}' wird ignoriert!", New Object() {strFilename}))
                ' True means the record counts as handled, even though nothing was written. The
                ' log entry is the only trace.
                Return True
            End If
            If intCountD = 0 And _intExpRowModeD = IClsDataExchange.enumExpRowModeD.Update Then
                _dtLog.Add(strFilename, clsGlobal.Rm.GetString("Msg_ExportToDbFilenameIsMissing", "Dateiname: '{0}' fehlt!", New Object() {strFilename}))
                Return True
            End If

            ' The machine directories are stored under strDstDir with the $(Machine) or
            ' $(Filename) placeholder text as written. They reach the destination only when the
            ' machine row is inserted here.
            Dim aryDir(2) As String
            ' Example: with strDstDir R and DirDefM, the three directories are R\$(Machine)\Job,
            ' R\$(Machine)\Nc and R\$(Machine)\Opt. Any other mode gives R\$(Filename)\Job and so
            ' on.
            If _intDirDefaultMode = IClsDataExchange.enumExpDirDefaultMode.DirDefM Then
                aryDir(0) = EvteVik.EvteVik.PathCombine(_strDstDir, "$(Machine)\Job")
                aryDir(1) = EvteVik.EvteVik.PathCombine(_strDstDir, "$(Machine)\Nc")
                aryDir(2) = EvteVik.EvteVik.PathCombine(_strDstDir, "$(Machine)\Opt")
            Else
                aryDir(0) = EvteVik.EvteVik.PathCombine(_strDstDir, "$(Filename)\Job")
                aryDir(1) = EvteVik.EvteVik.PathCombine(_strDstDir, "$(Filename)\Nc")
                aryDir(2) = EvteVik.EvteVik.PathCombine(_strDstDir, "$(Filename)\Opt")
            End If

            SetCmdParaValue(_dbCmdDstMCnt, "Machine", strSrcM)
            ' Counted with the recased machine name.
            Dim intCountM As Integer = CInt(_dbCmdDstMCnt.ExecuteScalar)
            ' The machine is inserted only if it is missing and intExpRowModeM carries the Insert
            ' bit. A name already in _lstDstM, compared without case, is not inserted again by
            ' this instance.
            If intCountM = 0 And (_intExpRowModeM And IClsDataExchange.enumExpRowModeD.Add) = IClsDataExchange.enumExpRowModeD.Add Then
                If _lstDstM.Contains(strSrcM, StringComparer.CurrentCultureIgnoreCase) = False Then
                    ' Every column is filled from the source row first, then the three directory
                    ' columns are overridden. Each write below commits in its own transaction, so
                    ' an inserted machine stays even if the record insert after it fails.
                    SetCmdParaValues(_dbCmdDstMIns, dtSrcM.Rows(0))
                    SetCmdParaValue(_dbCmdDstMIns, "PepsDirectory", aryDir(0))
                    SetCmdParaValue(_dbCmdDstMIns, "NcDirectory", aryDir(1))
                    SetCmdParaValue(_dbCmdDstMIns, "OptNcDirectory", aryDir(2))
                    _dbCmdDstMIns.Transaction = _DbCnnDst.BeginTransaction
                    Try
                        ' The rows-affected count from the insert replaces the 0 from the count
                        ' query, which lets the check below pass.
                        intCountM = _dbCmdDstMIns.ExecuteNonQuery
                        _dbCmdDstMIns.Transaction.Commit()
                        ' Recorded only after the commit, so the list holds only machines that
                        ' really reached the destination.
                        _lstDstM.Add(strSrcM)
                    Catch ex As Exception
                        _dbCmdDstMIns.Transaction.Rollback()
                        Throw
                    End Try
                End If
            End If
            ' intCountM now holds either the existing count or the number of rows inserted. Zero
            ' means the destination has no such machine, and the record is skipped with True.
            If intCountM = 0 Then
                _dtLog.Add(strFilename, clsGlobal.Rm.GetString("Msg_ExportToDbMachineIsMissing", "Maschine: '{0}' fehlt im Ziel-Datenbank!", New Object() {strSrcM}))
                Return True
            End If
            ' A mode carrying both the Insert and Update bits inserts a missing row and updates an
            ' existing one. The rows-affected result replaces intCountD.
            If intCountD = 0 And (_intExpRowModeD And IClsDataExchange.enumExpRowModeD.Add) = IClsDataExchange.enumExpRowModeD.Add Then
                ' The insert parameters are filled from the recased source row. String values that
                ' are blank after trimming, and dates outside the accepted range, go in as NULL.
                SetCmdParaValues(_dbCmdDstDIns, dtSrcD.Rows(0))
                _dbCmdDstDIns.Transaction = _DbCnnDst.BeginTransaction
                Try
                    ' The rows-affected count replaces intCountD for the missing-row check below.
                    intCountD = _dbCmdDstDIns.ExecuteNonQuery
                    _dbCmdDstDIns.Transaction.Commit()
                Catch ex As Exception
                    _dbCmdDstDIns.Transaction.Rollback()
                    Throw
                End Try
            ElseIf (_intExpRowModeD And IClsDataExchange.enumExpRowModeD.Update) = IClsDataExchange.enumExpRowModeD.Update Then
                SetCmdParaValues(_dbCmdDstDUpd, dtSrcD.Rows(0))
                _dbCmdDstDUpd.Transaction = _DbCnnDst.BeginTransaction
                Try
                    ' An update that matches no row returns 0 here, and the record is then logged
                    ' as missing.
                    intCountD = _dbCmdDstDUpd.ExecuteNonQuery
                    _dbCmdDstDUpd.Transaction.Commit()
                Catch ex As Exception
                    _dbCmdDstDUpd.Transaction.Rollback()
                    Throw
                End Try
            End If
            If intCountD = 0 Then
                _dtLog.Add(strFilename, clsGlobal.Rm.GetString("Msg_ExportToDbFilenameIsMissing", "Dateiname: '{0}' fehlt im Ziel-Datenbank!", New Object() {strFilename}))
                Return True
            End If
            ' The destination rows are read back so the file paths are built from what the
            ' destination holds, including its own machine directories.
            SetCmdParaValue(_dbCmdDstDSel, "Filename", strFilename)
            Dim dtDstD As New DataTable
            dtDstD.Load(_dbCmdDstDSel.ExecuteReader())
            ' Returns True with nothing logged if the row cannot be read back.
            If dtDstD.Rows.Count = 0 Then Return True

            SetCmdParaValue(_dbCmdMDstSel, "Machine", strSrcM)
            Dim dtDstM As New DataTable
            dtDstM.Load(_dbCmdMDstSel.ExecuteReader())
            If dtDstM.Rows.Count = 0 Then Return True

            ' Files are copied only after the destination rows exist. If the copy reports
            ' problems, the rows stay written.
            If (_bolFileCopyJob Or _bolFileCopyNc) Then
                ' The source and destination CamData describe the same record at its old and new
                ' places, so GetCamFilesCopy can pair each file with its target.
                Dim camDataSrc As New JalleLia.CamData(clsGlobal.Country, dtSrcD.Rows(0), dtSrcM.Rows(0))
                ' Records with a reference electrode get no file copy and no source file deletion.
                ' The archive, comment and delete steps below still apply to them.
                If Not camDataSrc.HasRefElectrode Then
                    Dim camFilesSrc As New CamFiles(camDataSrc, clsGlobal.Depth, clsGlobal.FileSearchMode, objMyTask, pce)
                    Dim camDataDst As New JalleLia.CamData(clsGlobal.Country, dtDstD.Rows(0), dtDstM.Rows(0))
                    ' The copy list maps each source file to a destination path according to the
                    ' two rename modes and intDatStructurMode.
                    Dim lst As List(Of List(Of String)) = camFilesSrc.GetCamFilesCopy(camDataDst, True, True, _intFileRenameMode, _intFileRenameModeDat, _intDatStructurMode)
                    Dim lstFilesOverWrite As New List(Of String)
                    Dim status As enumCamIoStatus = EvteVik.EvteVik.FilesCopy(lst, _overWriteIterate, _overWrite, _errIterate, _errIgnore, lstFilesOverWrite, Nothing)
                    bolErr = lstFilesOverWrite.Count <> 0
                    If bolErr Then _dtLog.Add(camDataSrc.Filename, String.Join(vbCrLf, lstFilesOverWrite.ToArray))
                    ' Source files are deleted only after a fully successful copy, and only in
                    ' DataCopyFilesMove or DataMoveFilesMove. Zip entries are left out of the delete list. The folders
                    ' in lstDirDel are removed only when every file delete succeeded.
                    If status = enumCamIoStatus.Cancel Then
                        _cancelAll = True
                    ElseIf status = enumCamIoStatus.Successful AndAlso (_intExpMode = IClsDataExchange.enumExpMode.DataCopyFilesMove Or _intExpMode = IClsDataExchange.enumExpMode.DataMoveFilesMove) Then
                        ' Delete files
                        Dim lstFiles As List(Of String) = camFilesSrc.GetLstFileWithoutZipEntries()
                        Dim lstFilesError As New List(Of String)
                        ' FilesDelete gets three False flags. lstFilesError collects any messages
                        ' it produces.
                        Dim status2 As enumCamIoStatus = EvteVik.EvteVik.FilesDelete(lstFiles, False, False, False, lstFilesError)
                        bolErr = lstFilesError.Count <> 0
                        If bolErr Then _dtLog.Add(camDataSrc.Filename, String.Join(vbCrLf, lstFilesError.ToArray))
                        If status2 = enumCamIoStatus.Cancel Then
                            _cancelAll = True
                        ElseIf status2 = enumCamIoStatus.Successful Then
                            _bolDrSrcFilesDel = True
                            ' Folders are removed only after the file delete reported Successful,
                            ' which is also the only point where bolDrSrcFilesDel becomes True.
                            EvteVik.EvteVik.DirectoriesDelete(camFilesSrc.lstDirDel)
                        End If
                    End If
                    ' On cancel the record returns True at once, so the archive flag, the comment
                    ' and the source row delete are not applied.
                    If _cancelAll Then Return True
                    camFilesSrc = Nothing
                    camDataSrc = Nothing
                    camDataDst = Nothing
                    lst = Nothing
                End If
            End If
            ' Any problem in copying or deleting files skips every source update below, so the
            ' source row keeps its archive flag, comment and existence.
            If Not bolErr Then
                ' DataCopyFilesMove keeps the source row but marks it as archived.
                If _intExpMode = IClsDataExchange.enumExpMode.DataCopyFilesMove Then
                    If Not bolErr Then
                        ' True goes into DATAARCHIVE for the filename in its original case.
                        SetCmdParaValue(_dbCmdSrcDUpdDataArchive, "DATAARCHIVE", True)
                        SetCmdParaValue(_dbCmdSrcDUpdDataArchive, "FILENAME", strFilenameSrc)
                        _dbCmdSrcDUpdDataArchive.Transaction = _DbCnnSrc.BeginTransaction
                        Try
                            _dbCmdSrcDUpdDataArchive.ExecuteNonQuery()
                            _dbCmdSrcDUpdDataArchive.Transaction.Commit()
                            ' Set only after the commit, so a failed update leaves the flag False.
                            _bolDrSrcUpd = True
                        Catch ex As Exception
                            _dbCmdSrcDUpdDataArchive.Transaction.Rollback()
                            Throw
                        End Try
                    End If
                End If
                ' The comment is appended on a new line: an existing "A" plus strSrcDataComment
                ' "B" gives "A", CRLF, "B". An empty existing comment is simply replaced.
                If (_intExpMode = IClsDataExchange.enumExpMode.DataCopyFilesCopy Or _intExpMode = IClsDataExchange.enumExpMode.DataCopyFilesMove) And Not String.IsNullOrEmpty(_strSrcDataComment) Then
                    ' Update DataComment
                    If Not bolErr Then
                        If strDataComment.Length = 0 Then
                            strDataComment = _strSrcDataComment
                        Else
                            strDataComment = strDataComment & vbCrLf & _strSrcDataComment
                        End If
                        SetCmdParaValue(_dbCmdSrcDUpdDataCommand, "DataComment", strDataComment)
                        SetCmdParaValue(_dbCmdSrcDUpdDataCommand, "FILENAME", strFilenameSrc)
                        _dbCmdSrcDUpdDataCommand.Transaction = _DbCnnSrc.BeginTransaction
                        Try
                            _dbCmdSrcDUpdDataCommand.ExecuteNonQuery()
                            _dbCmdSrcDUpdDataCommand.Transaction.Commit()
                            _bolDrSrcUpd = True
                        Catch ex As Exception
                            _dbCmdSrcDUpdDataCommand.Transaction.Rollback()
                            Throw
                        End Try
                    End If
                End If
                If (_intExpMode = IClsDataExchange.enumExpMode.DataMoveFilesMove) Then
                    If Not bolErr Then
                        ' DataMoveFilesMove removes the source record through clsNst, using the provider
                        ' factory and connection string rather than the command prepared on
                        ' _DbCnnSrc.
                        clsNst.NstPrgDelete(_DbDcSrc.Pf, _DbDcSrc.CnnStr, strFilenameSrc, CamDataType)
                        ' Set only after NstPrgDelete returns. If it throws, the outer catch
                        ' rethrows and the flag stays False.
                        _bolDrSrcDel = True
                    End If
                End If
            End If
            ' Failures in the copy or delete return False, while the destination rows already
            ' written stay in place.
            Return Not bolErr
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Deletes one source row. Unlike the export methods, any failure is logged under the file name
    ''' and reported as False instead of being thrown.
    ''' </summary>
    Public Function ImportFromDbDeleteDr(strFilename As String) As Boolean Implements IClsDataExchange.ImportFromDbDeleteDr
        ' The delete targets NCDATA or DATA, as chosen in DbDcSrcInit.
        Try
            SetCmdParaValue(_dbCmdSrcDDel, "FILENAME", strFilename)
            _dbCmdSrcDDel.Transaction = _DbCnnSrc.BeginTransaction
            Try
                _dbCmdSrcDDel.ExecuteNonQuery()
                _dbCmdSrcDDel.Transaction.Commit()
                ' The row count from ExecuteNonQuery is not examined, so a filename that matches
                ' no row also returns True.
                Return True
            Catch ex As Exception
                ' The inner catch rolls back and rethrows so the outer catch can log the message.
                ' No exception leaves this method.
                _dbCmdSrcDDel.Transaction.Rollback()
                Throw
            End Try
        Catch ex As Exception
            _dtLog.Add(strFilename, ex.Message.ToString)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Packs the record's rows, as NcData.xml, together with its files into
    ''' strDstDir\&lt;filename&gt;_&lt;suffix&gt;.zip. For example, "P100" with suffix "A" gives
    ''' P100_A.zip; the name uses the recased filename.
    ''' </summary>
    Public Function ExportToZip(strFilename As String, strZipSuffix As String, objMyTask As MyTask, pce As LorvotroProgressChangedEventArgs) As Boolean Implements IClsDataExchange.ExportToZip
        ' Reads and checks the record like the database exports and recases its keys. Then it
        ' writes both rows as XML into an archive together with the files, and finally handles the
        ' source according to intExpMode.
        Try
            ' Check if Filelock Process Src 
            _bolDrSrcUpd = False
            _bolDrSrcDel = False
            _bolDrSrcFilesDel = False
            Dim bolErr As Boolean = False
            ' The folder is created before the record is read, so a record that fails later still
            ' leaves the folder behind. A Nothing or invalid folder fails here, and its exception
            ' message is logged under the record name.
            If Not Directory.Exists(_strDstDir) Then
                Try
                    Directory.CreateDirectory(_strDstDir)
                Catch ex As Exception
                    bolErr = True
                    _dtLog.Add(strFilename, ex.Message.ToString)
                End Try
            End If
            If bolErr Then Return False

            SetCmdParaValue(_dbCmdSrcDSel, "Filename", strFilename)
            Dim dtSrcD As New DataTable
            dtSrcD.Load(_dbCmdSrcDSel.ExecuteReader())
            If dtSrcD.Rows.Count = 0 Then
                bolErr = True
                _dtLog.Add(strFilename, clsGlobal.Rm.GetString("Msg_DtRowDMissingSrc", "Datensatz '{0}' fehlt in der Quell-Datenbank!", New Object() {strFilename}))
            End If
            If bolErr Then Return False

            Dim strSrcM As String = dtSrcD.Rows(0).Item("Machine")
            SetCmdParaValue(_dbCmdSrcMSel, "Machine", strSrcM)
            Dim dtSrcM As New DataTable
            dtSrcM.Load(_dbCmdSrcMSel.ExecuteReader())
            If dtSrcM.Rows.Count = 0 Then
                bolErr = True
                _dtLog.Add(strFilename, clsGlobal.Rm.GetString("Msg_DtRowMMissingSrc", "Maschine '{0}' fehlt in der Quell-Datenbank!", New Object() {strFilename}))
            End If
            If bolErr Then Return False
            CheckFileLockSrc(strFilename, bolErr)
            If bolErr Then Return False

            Dim objCamData As New JalleLia.CamData(clsGlobal.Country, dtSrcD.Rows(0), dtSrcM.Rows(0))
            ' Check if Filelock Process TaskID Src
            Dim strPath As String = objCamData.GetFile("FullFileJob")
            CheckFileLockTaskIdSrc(strFilename, strPath, bolErr)
            If bolErr Then Return False

            Dim CamDataType As JalleLia.enumCamDataType = objCamData.NcDataType
            Dim iniDataArchive As Integer = CInt(objCamData.GetVal("DataArchive", 0))
            Dim iniReleased As Integer = CInt(objCamData.GetVal("Released", 0))
            Dim strDataComment As String = CStr(objCamData.GetVal("DataComment", ""))

            objCamData = Nothing

            If _intExpMode <> IClsDataExchange.enumExpMode.DataCopyFilesCopy And _intNstRecordDeleteMode = clsPGAllUsersSettings.enumNstMode.NstOn Then
                If CamDataType = enumCamDataType.Asm Then
                    SetCmdParaValue(_dbCmdSrcNstPrtAsmCnt, "ASMPRTFILENAME", strFilename)
                    Dim intTmpCount As Integer = CInt(_dbCmdSrcNstPrtAsmCnt.ExecuteScalar)
                    If intTmpCount > 0 Then
                        ' Filter used in Nst-Table as part kzasmpartfilename
                        _dtLog.Add(strFilename, clsGlobal.Rm.GetString("Msg_NstRelAsm", "Zusammenbau"))
                        SetCmdParaValue(_dbCmdSrcNstPrtAsmSel, "ASMPRTFILENAME", strFilename)
                        Dim dbDr As DbDataReader = _dbCmdSrcNstPrtAsmSel.ExecuteReader
                        While dbDr.Read
                            If _intExpMode = IClsDataExchange.enumExpMode.DataCopyFilesMove Or _intExpMode = IClsDataExchange.enumExpMode.DataMoveFilesMove Then bolErr = True
                            _dtLog.Add(strFilename, vbTab & dbDr.GetString(0))
                        End While
                        dbDr.Close()
                    End If
                    SetCmdParaValue(_dbCmdSrcNstPrtOrdCnt, "ORDPRTFILENAME", strFilename)
                    intTmpCount = CInt(_dbCmdSrcNstPrtOrdCnt.ExecuteScalar)
                    If intTmpCount > 0 Then
                        ' Filter used in Nst-Table as part kzordpartfilename
                        _dtLog.Add(strFilename, clsGlobal.Rm.GetString("Msg_NstRelOrd", "Auftrag"))
                        SetCmdParaValue(_dbCmdSrcNstPrtOrdSel, "ORDPRTFILENAME", strFilename)
                        Dim dbDr As DbDataReader = _dbCmdSrcNstPrtOrdSel.ExecuteReader
                        While dbDr.Read
                            If _intExpMode = IClsDataExchange.enumExpMode.DataCopyFilesMove Or _intExpMode = IClsDataExchange.enumExpMode.DataMoveFilesMove Then bolErr = True
                            _dtLog.Add(strFilename, vbTab & dbDr.GetString(0))
                        End While
                        dbDr.Close()
                    End If
                    SetCmdParaValue(_dbCmdSrcNstPrtPrgCnt, "PRGPRTFILENAME", strFilename)
                    intTmpCount = CInt(_dbCmdSrcNstPrtPrgCnt.ExecuteScalar)
                    If intTmpCount > 0 Then
                        ' Filter used in Nst-Table as part kzprgfilename
                        _dtLog.Add(strFilename, clsGlobal.Rm.GetString("Msg_NstRelPrg", "Programm"))
                        SetCmdParaValue(_dbCmdSrcNstPrtPrgSel, "PRGPRTFILENAME", strFilename)
                        Dim dbDr As DbDataReader = _dbCmdSrcNstPrtPrgSel.ExecuteReader
                        While dbDr.Read
                            If _intExpMode = IClsDataExchange.enumExpMode.DataCopyFilesMove Or _intExpMode = IClsDataExchange.enumExpMode.DataMoveFilesMove Then bolErr = True
                            _dtLog.Add(strFilename, vbTab & dbDr.GetString(0))
                        End While
                        dbDr.Close()
                    End If

                ElseIf CamDataType = enumCamDataType.Ord Then
                    SetCmdParaValue(_dbCmdSrcNstAsmOrdCnt, "ORDASMFILENAME", strFilename)
                    Dim intTmpCount As Integer = CInt(_dbCmdSrcNstAsmOrdCnt.ExecuteScalar)
                    If intTmpCount > 0 Then
                        ' Filter used in Nst-Table as part kzordpartfilename
                        _dtLog.Add(strFilename, clsGlobal.Rm.GetString("Msg_NstRelOrd", "Auftrag"))
                        SetCmdParaValue(_dbCmdSrcNstAsmOrdSel, "ORDASMFILENAME", strFilename)
                        Dim dbDr As DbDataReader = _dbCmdSrcNstAsmOrdSel.ExecuteReader
                        While dbDr.Read
                            If _intExpMode = IClsDataExchange.enumExpMode.DataCopyFilesMove Or _intExpMode = IClsDataExchange.enumExpMode.DataMoveFilesMove Then bolErr = True
                            _dtLog.Add(strFilename, vbTab & dbDr.GetString(0))
                        End While
                        dbDr.Close()
                    End If
                    SetCmdParaValue(_dbCmdSrcNstAsmPrgCnt, "PRGASMFILENAME", strFilename)
                    intTmpCount = CInt(_dbCmdSrcNstAsmPrgCnt.ExecuteScalar)
                    If intTmpCount > 0 Then
                        ' Filter used in Nst-Table as part kzprgfilename
                        _dtLog.Add(strFilename, clsGlobal.Rm.GetString("Msg_NstRelPrg", "Programm"))
                        SetCmdParaValue(_dbCmdSrcNstAsmPrgSel, "PRGASMFILENAME", strFilename)
                        Dim dbDr As DbDataReader = _dbCmdSrcNstAsmPrgSel.ExecuteReader
                        While dbDr.Read
                            If _intExpMode = IClsDataExchange.enumExpMode.DataCopyFilesMove Or _intExpMode = IClsDataExchange.enumExpMode.DataMoveFilesMove Then bolErr = True
                            _dtLog.Add(strFilename, vbTab & dbDr.GetString(0))
                        End While
                        dbDr.Close()
                    End If
                ElseIf CamDataType = enumCamDataType.Prg Then
                    SetCmdParaValue(_dbCmdSrcNstOrdPrgCnt, "PRGORDFILENAME", strFilename)
                    Dim intTmpCount As Integer = CInt(_dbCmdSrcNstOrdPrgCnt.ExecuteScalar)
                    If intTmpCount > 0 Then
                        ' Filter used in Nst-Table as part kzprgfilename
                        _dtLog.Add(strFilename, clsGlobal.Rm.GetString("Msg_NstRelPrg", "Programm"))
                        SetCmdParaValue(_dbCmdSrcNstOrdPrgSel, "PRGORDFILENAME", strFilename)
                        Dim dbDr As DbDataReader = _dbCmdSrcNstOrdPrgSel.ExecuteReader
                        While dbDr.Read
                            If _intExpMode = IClsDataExchange.enumExpMode.DataCopyFilesMove Or _intExpMode = IClsDataExchange.enumExpMode.DataMoveFilesMove Then bolErr = True
                            _dtLog.Add(strFilename, vbTab & dbDr.GetString(0))
                        End While
                        dbDr.Close()
                    End If
                End If
            End If
            If bolErr Then Return False


            Dim strFilenameSrc As String = strFilename
            ' ### Adjust Character Casing
            If _intPrimaryKeyCharacterCasing = CharacterCasing.Lower Then
                strSrcM = strSrcM.ToLower
                strFilename = strFilename.ToLower
                dtSrcM.Rows(0)("MACHINE") = dtSrcM.Rows(0)("MACHINE").ToString.ToLower
                dtSrcD.Rows(0)("MACHINE") = dtSrcD.Rows(0)("MACHINE").ToString.ToLower
                dtSrcD.Rows(0)("FILENAME") = dtSrcD.Rows(0)("FILENAME").ToString.ToLower
                dtSrcD.Rows(0)("PROGRAMNUMBER") = dtSrcD.Rows(0)("PROGRAMNUMBER").ToString.ToLower
            ElseIf _intPrimaryKeyCharacterCasing = CharacterCasing.Upper Then
                strSrcM = strSrcM.ToUpper
                strFilename = strFilename.ToUpper
                dtSrcM.Rows(0)("MACHINE") = dtSrcM.Rows(0)("MACHINE").ToString.ToUpper
                dtSrcD.Rows(0)("MACHINE") = dtSrcD.Rows(0)("MACHINE").ToString.ToUpper
                dtSrcD.Rows(0)("FILENAME") = dtSrcD.Rows(0)("FILENAME").ToString.ToUpper
                dtSrcD.Rows(0)("PROGRAMNUMBER") = dtSrcD.Rows(0)("PROGRAMNUMBER").ToString.ToUpper
            End If

            ' Element mapping makes GetXml write each column as a child element.
            Dim dsExp As New DsNcData
            For Each column As DataColumn In dsExp.Tables("Machine").Columns
                column.ColumnMapping = MappingType.Element
            Next
            For Each column As DataColumn In dsExp.Tables("NcData").Columns
                column.ColumnMapping = MappingType.Element
            Next
            ' ImportRow copies the recased rows into the typed tables, matching columns by name.
            dsExp.Tables("Machine").ImportRow(dtSrcM.Rows(0))
            dsExp.Tables("NcData").ImportRow(dtSrcD.Rows(0))
            Dim aryDir(2) As String
            ' The destination CamData below is built from these rows, so its paths start from
            ' these relative folder names rather than from a full path.
            aryDir(0) = "Job"
            aryDir(1) = "Nc"
            aryDir(2) = "Opt"
            ' The machine directories are replaced by relative names, so the real source paths are
            ' not written into the archive.
            dsExp.Tables("Machine").Rows(0)("PepsDirectory") = aryDir(0)
            dsExp.Tables("Machine").Rows(0)("NcDirectory") = aryDir(1)
            dsExp.Tables("Machine").Rows(0)("OptNcDirectory") = aryDir(2)
            ' Test DbNull Values and convert to DbNull
            dsExp.Tables("Machine").AcceptChanges()
            dsExp.Tables("NcData").AcceptChanges()
            ' Before the XML is taken, blank strings become DBNull, out-of-range dates are moved
            ' inside the range, and a null DATATYPE becomes 0.
            DataSetSetDbNullAndDateTimeAndDatatype(dsExp)
            dsExp.AcceptChanges()
            Dim zipFile As String = EvteVik.EvteVik.PathCombine(_strDstDir, String.Format("{0}_{1}.zip", strFilename, strZipSuffix))
            ' These are the dataset's own tables, so the destination CamData sees the relative
            ' directories and the cleaned values.
            Dim dtDstM As DataTable = dsExp.Tables("Machine")
            Dim dtDstD As DataTable = dsExp.Tables("NcData")
            If (_bolFileCopyJob Or _bolFileCopyNc) Then
                Dim camDataSrc As New JalleLia.CamData(clsGlobal.Country, dtSrcD.Rows(0), dtSrcM.Rows(0))
                If Not camDataSrc.HasRefElectrode Then
                    Dim camFilesSrc As New CamFiles(camDataSrc, clsGlobal.Depth, clsGlobal.FileSearchMode, objMyTask, pce)
                    Dim camDataDst As New JalleLia.CamData(clsGlobal.Country, dtDstD.Rows(0), dtDstM.Rows(0))
                    Dim lst As List(Of List(Of String)) = camFilesSrc.GetCamFilesCopy(camDataDst, True, True, _intFileRenameMode, _intFileRenameModeDat, _intDatStructurMode)
                    ' NcData.xml is put first in the list handed to ZipCompressDs. ImportFromZip
                    ' reads the entry back by this exact name.
                    lst.Insert(0, New List(Of String)({Nothing, "NcData.xml", dsExp.GetXml}))
                    Dim lstFilesError As New List(Of String)
                    ' Only the error flags are passed. The copy jobs, headed by the XML entry, are
                    ' written into zipFile, and lstFilesError receives any messages.
                    Dim Status As enumCamIoStatus = EvteVik.EvteVik.ZipCompressDs(zipFile, lst, _errIterate, _errIgnore, lstFilesError, Nothing, Nothing)
                    bolErr = lstFilesError.Count <> 0
                    If bolErr Then _dtLog.Add(camDataSrc.Filename, String.Join(vbCrLf, lstFilesError.ToArray))
                    If Status = enumCamIoStatus.Cancel Then
                        _cancelAll = True
                    ElseIf Status = enumCamIoStatus.Successful AndAlso (_intExpMode = IClsDataExchange.enumExpMode.DataCopyFilesMove Or _intExpMode = IClsDataExchange.enumExpMode.DataMoveFilesMove) Then
                        ' Delete files
                        Dim lstFiles As List(Of String) = camFilesSrc.GetLstFileWithoutZipEntries()
                        Dim lstFilesError2 As New List(Of String)
                        Dim Status2 As enumCamIoStatus = EvteVik.EvteVik.FilesDelete(lstFiles, False, False, False, lstFilesError2)
                        bolErr = lstFilesError2.Count <> 0
                        If bolErr Then _dtLog.Add(camDataSrc.Filename, String.Join(vbCrLf, lstFilesError2.ToArray))
                        If Status2 = enumCamIoStatus.Cancel Then
                            _cancelAll = True
                        ElseIf Status2 = enumCamIoStatus.Successful Then
                            _bolDrSrcFilesDel = True
                            EvteVik.EvteVik.DirectoriesDelete(camFilesSrc.lstDirDel)
                        End If
                    End If
                    If _cancelAll Then Return True
                    camFilesSrc = Nothing
                    camDataSrc = Nothing
                    camDataDst = Nothing
                    lst = Nothing
                End If
            End If
            ' DataCopyFilesMove does not set DATAARCHIVE in this method. Only the comment and the DataMoveFilesMove
            ' delete follow the zip.
            If Not bolErr Then
                If (_intExpMode = IClsDataExchange.enumExpMode.DataCopyFilesCopy Or _intExpMode = IClsDataExchange.enumExpMode.DataCopyFilesMove) And Not String.IsNullOrEmpty(_strSrcDataComment) Then
                    ' Update DataComment
                    If Not bolErr Then
                        If strDataComment.Length = 0 Then
                            strDataComment = _strSrcDataComment
                        Else
                            strDataComment = strDataComment & vbCrLf & _strSrcDataComment
                        End If
                        SetCmdParaValue(_dbCmdSrcDUpdDataCommand, "DataComment", strDataComment)
                        SetCmdParaValue(_dbCmdSrcDUpdDataCommand, "FILENAME", strFilenameSrc)
                        _dbCmdSrcDUpdDataCommand.Transaction = _DbCnnSrc.BeginTransaction
                        Try
                            _dbCmdSrcDUpdDataCommand.ExecuteNonQuery()
                            _dbCmdSrcDUpdDataCommand.Transaction.Commit()
                            _bolDrSrcUpd = True
                        Catch ex As Exception
                            _dbCmdSrcDUpdDataCommand.Transaction.Rollback()
                            Throw
                        End Try
                    End If
                End If
                ' The source record is deleted only in DataMoveFilesMove, and only after the
                ' archive and any file delete reported no problems.
                If (_intExpMode = IClsDataExchange.enumExpMode.DataMoveFilesMove) Then
                    If Not bolErr Then
                        clsNst.NstPrgDelete(_DbDcSrc.Pf, _DbDcSrc.CnnStr, strFilenameSrc, CamDataType)
                        _bolDrSrcDel = True
                    End If
                End If

            End If
            Return Not bolErr
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Deletes the record's files (not zip entries) in every mode, without copying them first. Only
    ''' DataMoveFilesMove also removes the record. Nesting references stop DataCopyFilesMove and DataMoveFilesMove as in the other
    ''' exports.
    ''' </summary>
    Public Function ExportToRecycleBin(strFilename As String) As Boolean Implements IClsDataExchange.ExportToRecycleBin
        ' Runs the same record, lock and nesting checks as the exports, then deletes files.
        ' Nothing is copied or written to a destination, so only DbDcSrcInit is needed.
        Try
            ' Check if Filelock Process Src 
            _bolDrSrcUpd = False
            _bolDrSrcDel = False
            _bolDrSrcFilesDel = False
            Dim bolErr As Boolean = False
            SetCmdParaValue(_dbCmdSrcDSel, "Filename", strFilename)
            Dim dtSrcD As New DataTable
            dtSrcD.Load(_dbCmdSrcDSel.ExecuteReader())
            If dtSrcD.Rows.Count = 0 Then
                bolErr = True
                _dtLog.Add(strFilename, clsGlobal.Rm.GetString("Msg_DtRowDMissingSrc", "Datensatz '{0}' fehlt in der Quell-Datenbank!", New Object() {strFilename}))
            End If
            If bolErr Then Return False

            Dim strSrcM As String = dtSrcD.Rows(0).Item("Machine")
            SetCmdParaValue(_dbCmdSrcMSel, "Machine", strSrcM)
            Dim dtSrcM As New DataTable
            dtSrcM.Load(_dbCmdSrcMSel.ExecuteReader())
            If dtSrcM.Rows.Count = 0 Then
                bolErr = True
                _dtLog.Add(strFilename, clsGlobal.Rm.GetString("Msg_DtRowMMissingSrc", "Maschine '{0}' fehlt in der Quell-Datenbank!", New Object() {strFilename}))
            End If
            If bolErr Then Return False
            CheckFileLockSrc(strFilename, bolErr)
            If bolErr Then Return False

            Dim objCamData As New JalleLia.CamData(clsGlobal.Country, dtSrcD.Rows(0), dtSrcM.Rows(0))
            ' Check if Filelock Process TaskID Src
            Dim strPath As String = objCamData.GetFile("FullFileJob")
            CheckFileLockTaskIdSrc(strFilename, strPath, bolErr)
            If bolErr Then Return False

            Dim CamDataType As JalleLia.enumCamDataType = objCamData.NcDataType
            Dim iniDataArchive As Integer = CInt(objCamData.GetVal("DataArchive", 0))
            Dim iniReleased As Integer = CInt(objCamData.GetVal("Released", 0))
            Dim strDataComment As String = CStr(objCamData.GetVal("DataComment", ""))

            objCamData = Nothing

            If _intExpMode <> IClsDataExchange.enumExpMode.DataCopyFilesCopy And _intNstRecordDeleteMode = clsPGAllUsersSettings.enumNstMode.NstOn Then
                If CamDataType = enumCamDataType.Asm Then
                    SetCmdParaValue(_dbCmdSrcNstPrtAsmCnt, "ASMPRTFILENAME", strFilename)
                    Dim intTmpCount As Integer = CInt(_dbCmdSrcNstPrtAsmCnt.ExecuteScalar)
                    If intTmpCount > 0 Then
                        ' Filter used in Nst-Table as part kzasmpartfilename
                        _dtLog.Add(strFilename, clsGlobal.Rm.GetString("Msg_NstRelAsm", "Zusammenbau"))
                        SetCmdParaValue(_dbCmdSrcNstPrtAsmSel, "ASMPRTFILENAME", strFilename)
                        Dim dbDr As DbDataReader = _dbCmdSrcNstPrtAsmSel.ExecuteReader
                        While dbDr.Read
                            If _intExpMode = IClsDataExchange.enumExpMode.DataCopyFilesMove Or _intExpMode = IClsDataExchange.enumExpMode.DataMoveFilesMove Then bolErr = True
                            _dtLog.Add(strFilename, vbTab & dbDr.GetString(0))
                        End While
                        dbDr.Close()
                    End If
                    SetCmdParaValue(_dbCmdSrcNstPrtOrdCnt, "ORDPRTFILENAME", strFilename)
                    intTmpCount = CInt(_dbCmdSrcNstPrtOrdCnt.ExecuteScalar)
                    If intTmpCount > 0 Then
                        ' Filter used in Nst-Table as part kzordpartfilename
                        _dtLog.Add(strFilename, clsGlobal.Rm.GetString("Msg_NstRelOrd", "Auftrag"))
                        SetCmdParaValue(_dbCmdSrcNstPrtOrdSel, "ORDPRTFILENAME", strFilename)
                        Dim dbDr As DbDataReader = _dbCmdSrcNstPrtOrdSel.ExecuteReader
                        While dbDr.Read
                            If _intExpMode = IClsDataExchange.enumExpMode.DataCopyFilesMove Or _intExpMode = IClsDataExchange.enumExpMode.DataMoveFilesMove Then bolErr = True
                            _dtLog.Add(strFilename, vbTab & dbDr.GetString(0))
                        End While
                        dbDr.Close()
                    End If
                    SetCmdParaValue(_dbCmdSrcNstPrtPrgCnt, "PRGPRTFILENAME", strFilename)
                    intTmpCount = CInt(_dbCmdSrcNstPrtPrgCnt.ExecuteScalar)
                    If intTmpCount > 0 Then
                        ' Filter used in Nst-Table as part kzprgfilename
                        _dtLog.Add(strFilename, clsGlobal.Rm.GetString("Msg_NstRelPrg", "Programm"))
                        SetCmdParaValue(_dbCmdSrcNstPrtPrgSel, "PRGPRTFILENAME", strFilename)
                        Dim dbDr As DbDataReader = _dbCmdSrcNstPrtPrgSel.ExecuteReader
                        While dbDr.Read
                            If _intExpMode = IClsDataExchange.enumExpMode.DataCopyFilesMove Or _intExpMode = IClsDataExchange.enumExpMode.DataMoveFilesMove Then bolErr = True
                            _dtLog.Add(strFilename, vbTab & dbDr.GetString(0))
                        End While
                        dbDr.Close()
                    End If

                ElseIf CamDataType = enumCamDataType.Ord Then
                    SetCmdParaValue(_dbCmdSrcNstAsmOrdCnt, "ORDASMFILENAME", strFilename)
                    Dim intTmpCount As Integer = CInt(_dbCmdSrcNstAsmOrdCnt.ExecuteScalar)
                    If intTmpCount > 0 Then
                        ' Filter used in Nst-Table as part kzordpartfilename
                        _dtLog.Add(strFilename, clsGlobal.Rm.GetString("Msg_NstRelOrd", "Auftrag"))
                        SetCmdParaValue(_dbCmdSrcNstAsmOrdSel, "ORDASMFILENAME", strFilename)
                        Dim dbDr As DbDataReader = _dbCmdSrcNstAsmOrdSel.ExecuteReader
                        While dbDr.Read
                            If _intExpMode = IClsDataExchange.enumExpMode.DataCopyFilesMove Or _intExpMode = IClsDataExchange.enumExpMode.DataMoveFilesMove Then bolErr = True
                            _dtLog.Add(strFilename, vbTab & dbDr.GetString(0))
                        End While
                        dbDr.Close()
                    End If
                    SetCmdParaValue(_dbCmdSrcNstAsmPrgCnt, "PRGASMFILENAME", strFilename)
                    intTmpCount = CInt(_dbCmdSrcNstAsmPrgCnt.ExecuteScalar)
                    If intTmpCount > 0 Then
                        ' Filter used in Nst-Table as part kzprgfilename
                        _dtLog.Add(strFilename, clsGlobal.Rm.GetString("Msg_NstRelPrg", "Programm"))
                        SetCmdParaValue(_dbCmdSrcNstAsmPrgSel, "PRGASMFILENAME", strFilename)
                        Dim dbDr As DbDataReader = _dbCmdSrcNstAsmPrgSel.ExecuteReader
                        While dbDr.Read
                            If _intExpMode = IClsDataExchange.enumExpMode.DataCopyFilesMove Or _intExpMode = IClsDataExchange.enumExpMode.DataMoveFilesMove Then bolErr = True
                            _dtLog.Add(strFilename, vbTab & dbDr.GetString(0))
                        End While
                        dbDr.Close()
                    End If
                ElseIf CamDataType = enumCamDataType.Prg Then
                    SetCmdParaValue(_dbCmdSrcNstOrdPrgCnt, "PRGORDFILENAME", strFilename)
                    Dim intTmpCount As Integer = CInt(_dbCmdSrcNstOrdPrgCnt.ExecuteScalar)
                    If intTmpCount > 0 Then
                        ' Filter used in Nst-Table as part kzprgfilename
                        _dtLog.Add(strFilename, clsGlobal.Rm.GetString("Msg_NstRelPrg", "Programm"))
                        SetCmdParaValue(_dbCmdSrcNstOrdPrgSel, "PRGORDFILENAME", strFilename)
                        Dim dbDr As DbDataReader = _dbCmdSrcNstOrdPrgSel.ExecuteReader
                        While dbDr.Read
                            If _intExpMode = IClsDataExchange.enumExpMode.DataCopyFilesMove Or _intExpMode = IClsDataExchange.enumExpMode.DataMoveFilesMove Then bolErr = True
                            _dtLog.Add(strFilename, vbTab & dbDr.GetString(0))
                        End While
                        dbDr.Close()
                    End If
                End If
            End If
            If bolErr Then Return False

            Dim camDataSrc As New JalleLia.CamData(clsGlobal.Country, dtSrcD.Rows(0), dtSrcM.Rows(0))
            ' Records with a reference electrode keep their files, and the method goes straight on
            ' to the record delete check.
            If Not camDataSrc.HasRefElectrode Then
                Dim camFilesSrc As New CamFiles(camDataSrc, clsGlobal.Depth, clsGlobal.FileSearchMode)
                Dim lstDataFiles As New List(Of String)
                ' The delete list comes from CamFiles' search of the record's directories, using
                ' clsGlobal's depth and search mode.
                Dim lstFiles As List(Of String) = camFilesSrc.GetLstFileWithoutZipEntries()
                Dim lstFilesError As New List(Of String)
                Dim status2 As enumCamIoStatus = EvteVik.EvteVik.FilesDelete(lstFiles, False, False, False, lstFilesError)
                bolErr = lstFilesError.Count <> 0
                If bolErr Then _dtLog.Add(camDataSrc.Filename, String.Join(vbCrLf, lstFilesError.ToArray))
                If status2 = enumCamIoStatus.Cancel Then
                    _cancelAll = True
                ElseIf status2 = enumCamIoStatus.Successful Then
                    _bolDrSrcFilesDel = True
                    EvteVik.EvteVik.DirectoriesDelete(camFilesSrc.lstDirDel)
                End If
                ' On cancel the record returns True, and the record delete below is skipped.
                If _cancelAll Then Return True
                camFilesSrc = Nothing
                camDataSrc = Nothing
            End If
            If Not bolErr AndAlso _intExpMode = IClsDataExchange.enumExpMode.DataMoveFilesMove Then
                ' This method recases nothing, so NstPrgDelete receives the filename exactly as it
                ' was passed.
                clsNst.NstPrgDelete(_DbDcSrc.Pf, _DbDcSrc.CnnStr, strFilename, CamDataType)
                _bolDrSrcDel = True
            End If
            Return Not bolErr
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Sets the first parameter whose SourceColumn matches key, ignoring case, so "Filename" sets
    ''' FILENAME. Non-date values go in unchanged. For a DateTime parameter, a value outside the
    ''' accepted range becomes DBNull, and a value inside it is cut to whole seconds, so
    ''' 10:15:30.750 is stored as 10:15:30. A key with no matching parameter changes nothing.
    ''' </summary>
    Private Sub SetCmdParaValue(ByRef dbCmd As DbCommand, key As String, value As Object)
        ' Walks every parameter, and the first one whose SourceColumn matches is the only one set.
        For Each cmdPara As DbParameter In dbCmd.Parameters
            If cmdPara.SourceColumn.ToLower = key.ToLower Then
                cmdPara.Value = value
                If cmdPara.DbType = DbType.DateTime Then
                    ' A DBNull stays DBNull and skips the range test.
                    If value Is DBNull.Value Then Exit For
                    Dim dtTmpMin As New DateTime(1753, 1, 1, 12, 0, 0)
                    Dim dtTmpMax As New DateTime(9999, 12, 13, 11, 59, 59)
                    ' Any other value for a date parameter must convert to DateTime, and CType
                    ' throws if it cannot.
                    Dim datReadTmp As DateTime = CType(value, DateTime)
                    If datReadTmp < dtTmpMin Then
                        cmdPara.Value = DBNull.Value
                        Exit Sub
                    End If
                    If datReadTmp > dtTmpMax Then
                        cmdPara.Value = DBNull.Value
                        Exit Sub
                    End If
                    ' The value is rebuilt from its own date and time parts, which drops
                    ' milliseconds and any smaller ticks.
                    cmdPara.Value = New DateTime(cmdPara.Value.Year, cmdPara.Value.Month, cmdPara.Value.Day, cmdPara.Value.Hour, cmdPara.Value.Minute, cmdPara.Value.Second)
                End If
                Exit For
            End If
        Next
    End Sub
    ''' <summary>
    ''' Every parameter's SourceColumn must be a column of the row, because DataRow.Item throws
    ''' otherwise. Dates follow the same rule as in SetCmdParaValue. A string that is empty or only
    ''' white space becomes DBNull, so "  " is stored as NULL while " A " is kept as it is.
    ''' </summary>
    Private Sub SetCmdParaValues(ByRef dbCmd As DbCommand, dt As DataRow)
        ' The same bounds as in SetCmdParaValue.
        Dim dtTmpMin As New DateTime(1753, 1, 1, 12, 0, 0)
        Dim dtTmpMax As New DateTime(9999, 12, 13, 11, 59, 59)
        For Each cmdPara As DbParameter In dbCmd.Parameters
            ' The raw row value is set first and then replaced wherever the date or string rule
            ' applies.
            cmdPara.Value = dt.Item(cmdPara.SourceColumn)
            If cmdPara.DbType = DbType.DateTime Then
                If Not IsDBNull(dt.Item(cmdPara.SourceColumn)) Then
                    Dim datReadTmp As DateTime = CType(dt.Item(cmdPara.SourceColumn), DateTime)
                    If datReadTmp < dtTmpMin Then
                        cmdPara.Value = DBNull.Value
                    ElseIf datReadTmp > dtTmpMax Then
                        cmdPara.Value = DBNull.Value
                    Else
                        cmdPara.Value = New DateTime(cmdPara.Value.Year, cmdPara.Value.Month, cmdPara.Value.Day, cmdPara.Value.Hour, cmdPara.Value.Minute, cmdPara.Value.Second)
                    End If
                End If
            ElseIf cmdPara.DbType = DbType.String Then
                If Not IsDBNull(dt.Item(cmdPara.SourceColumn)) Then
                    If dt.Item(cmdPara.SourceColumn).ToString.Trim.Length = 0 Then
                        cmdPara.Value = DBNull.Value
                    End If
                End If
            End If

        Next
    End Sub
    ''' <summary>
    ''' True as soon as anything was logged, including notes such as skipped rows or nesting
    ''' references that did not stop the record.
    ''' </summary>
    Public Function HasErros() As Boolean Implements IClsDataExchange.HasErros
        ' Counts log rows, so any note at all counts, not only errors.
        Return (_dtLog.Rows.Count <> 0)
    End Function
    Public Function ShowDialog() As DialogResult Implements IClsDataExchange.ShowDialog
        ' Both dialogs are shown by the log object itself, with whatever it has collected so far.
        Return _dtLog.ShowDialog()
    End Function
    Public Function ShowDialogTask() As DialogResult Implements IClsDataExchange.ShowDialogTask
        Return _dtLog.ShowDialogTask()
    End Function
    ''' <summary>
    ''' Collects every text logged under key, in table order, each followed by a line break. Returns
    ''' "" when nothing matches.
    ''' </summary>
    Public Function LogToKey(key As String) As String Implements IClsDataExchange.LogToKey
        Dim stb As New StringBuilder
        ' Single quotes are doubled for the DataTable.Select filter, so key A'B becomes key =
        ' 'A''B'. A Nothing key matches entries logged with an empty key.
        For Each dr As DataRow In _dtLog.Select(String.Format("key = '{0}'", If(key, "").Replace("'", "''")))
            stb.AppendLine(dr.Item("txt").ToString)
        Next
        Return stb.ToString
    End Function
    ''' <summary>
    ''' Reads the record from the archive's NcData.xml, writes it to the destination, then extracts
    ''' the files to the destination paths. The zip file name serves only for messages until the XML
    ''' supplies the real filename.
    ''' </summary>
    Public Function ImportFromZip(zipFile As String) As Boolean Implements IClsDataExchange.ImportFromZip
        ' Works only on the destination side, with the archive standing in for the source
        ' database. A destination init is enough.
        Try
            ' Check if Filelock Process Src 
            _bolDrSrcUpd = False
            _bolDrSrcDel = False
            _bolDrSrcFilesDel = False
            Dim bolErr As Boolean = False
            ' An archive named P100_A.zip gives P100_A, the key used until the XML supplies the
            ' real filename.
            Dim strFilenameSrc As String = Path.GetFileNameWithoutExtension(zipFile)
            Dim strXmlNcData As String = Nothing

            Dim dsImp As New DsNcData
            ' Any failure while reading the entry or parsing the XML is logged as a damaged
            ' archive, not thrown. A missing entry comes back as Nothing and gets its own message.
            Try
                ' ZipEntryToString returns Nothing when the archive has no such entry.
                strXmlNcData = EvteVik.EvteVik.ZipEntryToString(zipFile, "NcData.xml")
                If strXmlNcData Is Nothing Then
                    bolErr = True
                    _dtLog.Add(strFilenameSrc, clsGlobal.Rm.GetString("Msg_ExportToDbZipEntryNcDataIsMissing", "The XML file: 'NCDATA.XML' is missing in the source zip file '{0}'!", New Object() {strFilenameSrc}))
                Else
                    Using srdr As New StringReader(strXmlNcData)
                        ' ReadXml fills the typed Machine and NcData tables from the XML that
                        ' ExportToZip wrote.
                        dsImp.ReadXml(srdr)
                    End Using
                End If
            Catch ex As Exception
                bolErr = True
                _dtLog.Add(strFilenameSrc, clsGlobal.Rm.GetString("Msg_ExportToDbZipIsCorrupt", "The Source zip file '{0}' has been damaged!", New Object() {strFilenameSrc}))
            End Try
            If bolErr Then Return False

            ' An archive whose XML holds no NcData row is refused.
            Dim dtNcDataImp As DataTable = dsImp.Tables("NcData")
            If dtNcDataImp.Rows.Count = 0 Then
                bolErr = True
                _dtLog.Add(strFilenameSrc, clsGlobal.Rm.GetString("Msg_DtRowDMissingSrc", "Datensatz '{0}' fehlt in der Quell-Datenbank!", New Object() {strFilenameSrc}))
            End If
            If bolErr Then Return False

            ' From this point on, the filename read from the XML is the log key.
            Dim strFilename As String = dtNcDataImp.Rows(0).Item("Filename")
            Dim strSrcM As String = dtNcDataImp.Rows(0).Item("Machine")
            Dim dtMachineImp As DataTable = dsImp.Tables("Machine")
            If dtMachineImp.Rows.Count = 0 Then
                bolErr = True
                _dtLog.Add(strFilename, clsGlobal.Rm.GetString("Msg_DtRowMMissingSrc", "Maschine '{0}' fehlt in der Quell-Datenbank!", New Object() {strFilename}))
            End If
            If bolErr Then Return False

            ' ### Adjust Character Casing
            If _intPrimaryKeyCharacterCasing = CharacterCasing.Lower Then
                strSrcM = strSrcM.ToLower
                strFilename = strFilename.ToLower
                dtMachineImp.Rows(0)("MACHINE") = dtMachineImp.Rows(0)("MACHINE").ToString.ToLower
                dtNcDataImp.Rows(0)("MACHINE") = dtNcDataImp.Rows(0)("MACHINE").ToString.ToLower
                dtNcDataImp.Rows(0)("FILENAME") = dtNcDataImp.Rows(0)("FILENAME").ToString.ToLower
                dtNcDataImp.Rows(0)("PROGRAMNUMBER") = dtNcDataImp.Rows(0)("PROGRAMNUMBER").ToString.ToLower
            ElseIf _intPrimaryKeyCharacterCasing = CharacterCasing.Upper Then
                strSrcM = strSrcM.ToUpper
                strFilename = strFilename.ToUpper
                dtMachineImp.Rows(0)("MACHINE") = dtMachineImp.Rows(0)("MACHINE").ToString.ToUpper
                dtNcDataImp.Rows(0)("MACHINE") = dtNcDataImp.Rows(0)("MACHINE").ToString.ToUpper
                dtNcDataImp.Rows(0)("FILENAME") = dtNcDataImp.Rows(0)("FILENAME").ToString.ToUpper
                dtNcDataImp.Rows(0)("PROGRAMNUMBER") = dtNcDataImp.Rows(0)("PROGRAMNUMBER").ToString.ToUpper
            End If

            ' Check if D was already INSERTED sometime in this Method before - just return true 
            SetCmdParaValue(_dbCmdDstDCnt, "Filename", strFilename)
            Dim intCountD As Integer = CInt(_dbCmdDstDCnt.ExecuteScalar)
            ' Pure Add is compared with =, so AddUpdate goes on to the update branch, as in the
            ' exports.
            If intCountD = 1 And _intExpRowModeD = IClsDataExchange.enumExpRowModeD.Add Then
                _dtLog.Add(strFilename, clsGlobal.Rm.GetString("Msg_ExportToDbFilenameIsIgnore", "Filename:{0} is ignored!", New Object() {strFilename}))
                Return True
            End If
            If intCountD = 0 And _intExpRowModeD = IClsDataExchange.enumExpRowModeD.Update Then
                _dtLog.Add(strFilename, clsGlobal.Rm.GetString("Msg_ExportToDbFilenameIsMissing", "Filename:{0} is ignored!", New Object() {strFilename}))
                Return True
            End If

            Dim aryDir(2) As String
            If _intDirDefaultMode = IClsDataExchange.enumExpDirDefaultMode.DirDefM Then
                aryDir(0) = EvteVik.EvteVik.PathCombine(_strDstDir, "$(Machine)\Job")
                aryDir(1) = EvteVik.EvteVik.PathCombine(_strDstDir, "$(Machine)\Nc")
                aryDir(2) = EvteVik.EvteVik.PathCombine(_strDstDir, "$(Machine)\Opt")
            Else
                aryDir(0) = EvteVik.EvteVik.PathCombine(_strDstDir, "$(Filename)\Job")
                aryDir(1) = EvteVik.EvteVik.PathCombine(_strDstDir, "$(Filename)\Nc")
                aryDir(2) = EvteVik.EvteVik.PathCombine(_strDstDir, "$(Filename)\Opt")
            End If

            SetCmdParaValue(_dbCmdDstMCnt, "Machine", strSrcM)
            Dim intCountM As Integer = CInt(_dbCmdDstMCnt.ExecuteScalar)
            ' The same Insert-bit rule and _lstDstM guard as the database exports, applied to the
            ' machine row taken from the archive.
            If intCountM = 0 And (_intExpRowModeM And IClsDataExchange.enumExpRowModeD.Add) = IClsDataExchange.enumExpRowModeD.Add Then
                If _lstDstM.Contains(strSrcM, StringComparer.CurrentCultureIgnoreCase) = False Then
                    SetCmdParaValues(_dbCmdDstMIns, dtMachineImp.Rows(0))
                    SetCmdParaValue(_dbCmdDstMIns, "PepsDirectory", aryDir(0))
                    SetCmdParaValue(_dbCmdDstMIns, "NcDirectory", aryDir(1))
                    SetCmdParaValue(_dbCmdDstMIns, "OptNcDirectory", aryDir(2))
                    _dbCmdDstMIns.Transaction = _DbCnnDst.BeginTransaction
                    Try
                        intCountM = _dbCmdDstMIns.ExecuteNonQuery
                        _dbCmdDstMIns.Transaction.Commit()
                        _lstDstM.Add(strSrcM)
                    Catch ex As Exception
                        _dbCmdDstMIns.Transaction.Rollback()
                        Throw
                    End Try
                End If
            End If
            If intCountM = 0 Then
                _dtLog.Add(strFilename, clsGlobal.Rm.GetString("Msg_ExportToDbMachineIsMissing", "Machine:{0} is missing in Destination!", New Object() {strSrcM}))
                Return True
            End If
            If intCountD = 0 And (_intExpRowModeD And IClsDataExchange.enumExpRowModeD.Add) = IClsDataExchange.enumExpRowModeD.Add Then
                SetCmdParaValues(_dbCmdDstDIns, dtNcDataImp.Rows(0))
                _dbCmdDstDIns.Transaction = _DbCnnDst.BeginTransaction
                Try
                    intCountD = _dbCmdDstDIns.ExecuteNonQuery
                    _dbCmdDstDIns.Transaction.Commit()
                Catch ex As Exception
                    _dbCmdDstDIns.Transaction.Rollback()
                    Throw
                End Try
            ElseIf (_intExpRowModeD And IClsDataExchange.enumExpRowModeD.Update) = IClsDataExchange.enumExpRowModeD.Update Then
                SetCmdParaValues(_dbCmdDstDUpd, dtNcDataImp.Rows(0))
                _dbCmdDstDUpd.Transaction = _DbCnnDst.BeginTransaction
                Try
                    intCountD = _dbCmdDstDUpd.ExecuteNonQuery
                    _dbCmdDstDUpd.Transaction.Commit()
                Catch ex As Exception
                    _dbCmdDstDUpd.Transaction.Rollback()
                    Throw
                End Try
            End If
            If intCountD = 0 Then
                _dtLog.Add(strFilename, clsGlobal.Rm.GetString("Msg_ExportToDbFilenameIsMissing", "Filename:{0} is missing in Destination!", New Object() {strFilename}))
                Return True
            End If
            SetCmdParaValue(_dbCmdDstDSel, "Filename", strFilename)
            Dim dtDstD As New DataTable
            dtDstD.Load(_dbCmdDstDSel.ExecuteReader())
            If dtDstD.Rows.Count = 0 Then Return True

            SetCmdParaValue(_dbCmdMDstSel, "Machine", strSrcM)
            Dim dtDstM As New DataTable
            dtDstM.Load(_dbCmdMDstSel.ExecuteReader())
            If dtDstM.Rows.Count = 0 Then Return True


            ' The source CamData comes from the rows stored in the archive, whose directories are
            ' the relative Job, Nc and Opt names written by ExportToZip.
            If (_bolFileCopyJob Or _bolFileCopyNc) Then
                Dim camDataSrc As New JalleLia.CamData(clsGlobal.Country, dtNcDataImp.Rows(0), dtMachineImp.Rows(0))
                Dim camFilesSrc As New CamFiles(camDataSrc, zipFile)
                Dim camDataDst As New JalleLia.CamData(clsGlobal.Country, dtDstD.Rows(0), dtDstM.Rows(0))
                Dim lst As List(Of List(Of String)) = camFilesSrc.GetCamFilesCopy(camDataDst, True, True, _intFileRenameMode, _intFileRenameModeDat, _intDatStructurMode)
                Dim lstFilesError As New List(Of String)
                ' The files are taken from the archive itself, because CamFiles is built from
                ' zipFile, and extracted straight to the destination paths.
                Dim status As enumCamIoStatus = EvteVik.EvteVik.ZipUncompressDb(Nothing, zipFile, lst, _overWriteIterate, _overWrite, _errIterate, _errIgnore, lstFilesError)
                bolErr = lstFilesError.Count <> 0
                If bolErr Then _dtLog.Add(camDataSrc.Filename, String.Join(vbCrLf, lstFilesError.ToArray))
                If status = enumCamIoStatus.Cancel Then
                    _cancelAll = True
                ElseIf status = enumCamIoStatus.Successful AndAlso (_intExpMode = IClsDataExchange.enumExpMode.DataCopyFilesMove Or _intExpMode = IClsDataExchange.enumExpMode.DataMoveFilesMove) Then
                    ' Delete files
                    Dim lstFiles As New List(Of String)
                    ' In the move modes, the only file deleted is the archive itself.
                    lstFiles.Add(zipFile)
                    Dim lstFilesError2 As New List(Of String)
                    Dim status2 As enumCamIoStatus = EvteVik.EvteVik.FilesDelete(lstFiles, False, False, False, lstFilesError2)
                    bolErr = lstFilesError2.Count <> 0
                    If bolErr Then _dtLog.Add(camDataSrc.Filename, String.Join(vbCrLf, lstFilesError2.ToArray))
                    If status2 = enumCamIoStatus.Cancel Then
                        _cancelAll = True
                    ElseIf status2 = enumCamIoStatus.Successful Then
                        ' No folders are removed here, unlike in the exports.
                        _bolDrSrcFilesDel = True
                    End If
                End If
                If _cancelAll Then Return True
                camDataSrc = Nothing
                camDataDst = Nothing
                lst = Nothing
            End If

            ' No row is deleted here. _bolDrSrcDel only tells the caller that the record may now
            ' be removed.
            If Not bolErr AndAlso (_intExpMode = IClsDataExchange.enumExpMode.DataMoveFilesMove) Then
                If Not bolErr Then
                    _bolDrSrcDel = True
                End If
            End If

            Return Not bolErr
        Catch ex As Exception
            ' The catch logs under the archive name and clears bolDrSrcDel. The function then ends
            ' without a Return, so the result is False, and database errors do not propagate from
            ' this method.
            Try
                _dtLog.Add(Path.GetFileNameWithoutExtension(zipFile), ex.Message)
                _bolDrSrcDel = False
            Catch ex1 As Exception
                ' Only a failure while logging is rethrown.
                Throw
            End Try
        End Try
    End Function

    ''' <summary>
    ''' Imports a record whose NCDATA row the caller supplies in dtSrcD. Its key columns are recased
    ''' in place, so the caller's table changes too. The machine row comes from the source database
    ''' and is given intDirType and the passed directories; a Nothing or empty directory is stored
    ''' as DBNull.
    ''' </summary>
    Public Function ImportFiles(strFilename As String, dtSrcD As DataTable, strDirJob As String, strDirNc As String, strDirOpt As String, intDirType As EnumCamDirType, objMyTask As MyTask, pce As LorvotroProgressChangedEventArgs) As Boolean Implements IClsDataExchange.ImportFiles
        ' The caller supplies the NCDATA row, and the source machine comes from the source
        ' database. Both are written to the destination before the files are copied.
        Try
            ' Check if Filelock Process Src 
            _bolDrSrcUpd = False
            _bolDrSrcDel = False
            _bolDrSrcFilesDel = False
            Dim bolErr As Boolean = False
            ' An empty dtSrcD is refused. Otherwise only row 0 is used.
            If dtSrcD.Rows.Count = 0 Then
                bolErr = True
                _dtLog.Add(strFilename, clsGlobal.Rm.GetString("Msg_DtRowDMissingSrc", "Datensatz '{0}' fehlt in der Quell-Datenbank!", New Object() {strFilename}))
            End If
            If bolErr Then Return False
            Dim strSrcM As String = dtSrcD.Rows(0).Item("Machine")
            ' This lookup needs DbDcSrcInit as well as a destination init.
            SetCmdParaValue(_dbCmdSrcMSel, "Machine", strSrcM)
            Dim dtSrcM As New DataTable
            dtSrcM.Load(_dbCmdSrcMSel.ExecuteReader())
            If dtSrcM.Rows.Count = 0 Then
                bolErr = True
                _dtLog.Add(strFilename, clsGlobal.Rm.GetString("Msg_DtRowMMissingSrc", "Maschine '{0}' fehlt in der Quell-Datenbank!", New Object() {strFilename}))
            End If
            If bolErr Then Return False
            ' The source machine row is edited only in memory, and nothing is written back to the
            ' source database.
            dtSrcM.Rows(0).Item("DirectoryType") = intDirType
            If strDirJob Is Nothing OrElse strDirJob.Length = 0 Then
                dtSrcM.Rows(0).Item("PepsDirectory") = DBNull.Value
            Else
                dtSrcM.Rows(0).Item("PepsDirectory") = strDirJob
            End If
            If strDirNc Is Nothing OrElse strDirNc.Length = 0 Then
                dtSrcM.Rows(0).Item("NcDirectory") = DBNull.Value
            Else
                dtSrcM.Rows(0).Item("NcDirectory") = strDirNc
            End If
            If strDirOpt Is Nothing OrElse strDirOpt.Length = 0 Then
                dtSrcM.Rows(0).Item("OptNcDirectory") = DBNull.Value
            Else
                dtSrcM.Rows(0).Item("OptNcDirectory") = strDirOpt
            End If
            ' AcceptChanges commits these edits in the in-memory row.
            dtSrcM.AcceptChanges()

            ' ### Adjust Character Casing
            If _intPrimaryKeyCharacterCasing = CharacterCasing.Lower Then
                strSrcM = strSrcM.ToLower
                strFilename = strFilename.ToLower
                dtSrcM.Rows(0)("MACHINE") = dtSrcM.Rows(0)("MACHINE").ToString.ToLower
                dtSrcD.Rows(0)("MACHINE") = dtSrcD.Rows(0)("MACHINE").ToString.ToLower
                dtSrcD.Rows(0)("FILENAME") = dtSrcD.Rows(0)("FILENAME").ToString.ToLower
                dtSrcD.Rows(0)("PROGRAMNUMBER") = dtSrcD.Rows(0)("PROGRAMNUMBER").ToString.ToLower
            ElseIf _intPrimaryKeyCharacterCasing = CharacterCasing.Upper Then
                strSrcM = strSrcM.ToUpper
                strFilename = strFilename.ToUpper
                dtSrcM.Rows(0)("MACHINE") = dtSrcM.Rows(0)("MACHINE").ToString.ToUpper
                dtSrcD.Rows(0)("MACHINE") = dtSrcD.Rows(0)("MACHINE").ToString.ToUpper
                dtSrcD.Rows(0)("FILENAME") = dtSrcD.Rows(0)("FILENAME").ToString.ToUpper
                dtSrcD.Rows(0)("PROGRAMNUMBER") = dtSrcD.Rows(0)("PROGRAMNUMBER").ToString.ToUpper
            End If


            ' Check if D was already INSERTED sometime in this Method before - just return true 
            SetCmdParaValue(_dbCmdDstDCnt, "Filename", strFilename)
            Dim intCountD As Integer = CInt(_dbCmdDstDCnt.ExecuteScalar)
            If intCountD = 1 And _intExpRowModeD = IClsDataExchange.enumExpRowModeD.Add Then
                _dtLog.Add(strFilename, clsGlobal.Rm.GetString("Msg_ExportToDbFilenameIsIgnore", "Filename:{0} is ignored!", New Object() {strFilename}))
                Return True
            End If
            If intCountD = 0 And _intExpRowModeD = IClsDataExchange.enumExpRowModeD.Update Then
                _dtLog.Add(strFilename, clsGlobal.Rm.GetString("Msg_ExportToDbFilenameIsMissing", "Filename:{0} is ignored!", New Object() {strFilename}))
                Return True
            End If
            ' The destination machine always uses the $(Filename) layout here, whatever
            ' intDirDefaultMode says.
            Dim aryDir(2) As String
            aryDir(0) = EvteVik.EvteVik.PathCombine(_strDstDir, "$(Filename)\Job")
            aryDir(1) = EvteVik.EvteVik.PathCombine(_strDstDir, "$(Filename)\Nc")
            aryDir(2) = EvteVik.EvteVik.PathCombine(_strDstDir, "$(Filename)\Opt")
            SetCmdParaValue(_dbCmdDstMCnt, "Machine", strSrcM)
            Dim intCountM As Integer = CInt(_dbCmdDstMCnt.ExecuteScalar)
            If intCountM = 0 And (_intExpRowModeM And IClsDataExchange.enumExpRowModeD.Add) = IClsDataExchange.enumExpRowModeD.Add Then
                If _lstDstM.Contains(strSrcM, StringComparer.CurrentCultureIgnoreCase) = False Then
                    ' The machine insert first takes the passed directories from dtSrcM, then
                    ' replaces them with the $(Filename) paths. The passed directories therefore
                    ' reach only the source CamData below.
                    SetCmdParaValues(_dbCmdDstMIns, dtSrcM.Rows(0))
                    SetCmdParaValue(_dbCmdDstMIns, "PepsDirectory", aryDir(0))
                    SetCmdParaValue(_dbCmdDstMIns, "NcDirectory", aryDir(1))
                    SetCmdParaValue(_dbCmdDstMIns, "OptNcDirectory", aryDir(2))
                    _dbCmdDstMIns.Transaction = _DbCnnDst.BeginTransaction
                    Try
                        intCountM = _dbCmdDstMIns.ExecuteNonQuery
                        _dbCmdDstMIns.Transaction.Commit()
                        _lstDstM.Add(strSrcM)
                    Catch ex As Exception
                        _dbCmdDstMIns.Transaction.Rollback()
                        Throw
                    End Try
                End If
            End If
            If intCountM = 0 Then
                _dtLog.Add(strFilename, clsGlobal.Rm.GetString("Msg_ExportToDbMachineIsMissing", "Machine:{0} is missing in Destination!", New Object() {strSrcM}))
                Return True
            End If
            If intCountD = 0 And (_intExpRowModeD And IClsDataExchange.enumExpRowModeD.Add) = IClsDataExchange.enumExpRowModeD.Add Then
                SetCmdParaValues(_dbCmdDstDIns, dtSrcD.Rows(0))
                _dbCmdDstDIns.Transaction = _DbCnnDst.BeginTransaction
                Try
                    intCountD = _dbCmdDstDIns.ExecuteNonQuery
                    _dbCmdDstDIns.Transaction.Commit()
                Catch ex As Exception
                    _dbCmdDstDIns.Transaction.Rollback()
                    Throw
                End Try
            ElseIf (_intExpRowModeD And IClsDataExchange.enumExpRowModeD.Update) = IClsDataExchange.enumExpRowModeD.Update Then
                SetCmdParaValues(_dbCmdDstDUpd, dtSrcD.Rows(0))
                _dbCmdDstDUpd.Transaction = _DbCnnDst.BeginTransaction
                Try
                    intCountD = _dbCmdDstDUpd.ExecuteNonQuery
                    _dbCmdDstDUpd.Transaction.Commit()
                Catch ex As Exception
                    _dbCmdDstDUpd.Transaction.Rollback()
                    Throw
                End Try
            End If
            If intCountD = 0 Then
                _dtLog.Add(strFilename, clsGlobal.Rm.GetString("Msg_ExportToDbFilenameIsMissing", "Filename:{0} is missing in Destination!", New Object() {strFilename}))
                Return True
            End If
            SetCmdParaValue(_dbCmdDstDSel, "Filename", strFilename)
            Dim dtDstD As New DataTable
            dtDstD.Load(_dbCmdDstDSel.ExecuteReader())
            If dtDstD.Rows.Count = 0 Then Return True

            SetCmdParaValue(_dbCmdMDstSel, "Machine", strSrcM)
            Dim dtDstM As New DataTable
            dtDstM.Load(_dbCmdMDstSel.ExecuteReader())
            If dtDstM.Rows.Count = 0 Then Return True

            ' No reference electrode test is made here, unlike in the database exports.
            If (_bolFileCopyJob Or _bolFileCopyNc) Then
                ' Built from the edited machine row, so the source files are searched in the
                ' passed directories with the given intDirType.
                Dim camDataSrc As New JalleLia.CamData(clsGlobal.Country, dtSrcD.Rows(0), dtSrcM.Rows(0))
                Dim camFilesSrc As New CamFiles(camDataSrc, clsGlobal.Depth, clsGlobal.FileSearchMode, objMyTask, pce)
                Dim camDataDst As New JalleLia.CamData(clsGlobal.Country, dtDstD.Rows(0), dtDstM.Rows(0))
                Dim lst As List(Of List(Of String)) = camFilesSrc.GetCamFilesCopy(camDataDst, True, True, _intFileRenameMode, _intFileRenameModeDat, _intDatStructurMode)
                Dim lstFilesError As New List(Of String)
                Dim status As enumCamIoStatus = EvteVik.EvteVik.FilesCopy(lst, _overWriteIterate, _overWrite, _errIterate, _errIgnore, lstFilesError, Nothing)
                bolErr = lstFilesError.Count <> 0
                If bolErr Then _dtLog.Add(camDataSrc.Filename, String.Join(vbCrLf, lstFilesError.ToArray))
                If status = enumCamIoStatus.Cancel Then
                    _cancelAll = True
                ElseIf status = enumCamIoStatus.Successful AndAlso (_intExpMode = IClsDataExchange.enumExpMode.DataCopyFilesMove Or _intExpMode = IClsDataExchange.enumExpMode.DataMoveFilesMove) Then
                    ' Delete files
                    Dim lstFiles As List(Of String) = camFilesSrc.GetLstFileWithoutZipEntries()
                    Dim lstFilesError2 As New List(Of String)
                    Dim Status2 As enumCamIoStatus = EvteVik.EvteVik.FilesDelete(lstFiles, False, False, False, lstFilesError2)
                    bolErr = lstFilesError2.Count <> 0
                    If bolErr Then _dtLog.Add(camDataSrc.Filename, String.Join(vbCrLf, lstFilesError2.ToArray))
                    If Status2 = enumCamIoStatus.Cancel Then
                        _cancelAll = True
                    ElseIf Status2 = enumCamIoStatus.Successful Then
                        _bolDrSrcFilesDel = True
                        EvteVik.EvteVik.DirectoriesDelete(camFilesSrc.lstDirDel)
                    End If
                End If
                If _cancelAll Then Return True
                camFilesSrc = Nothing
                camDataSrc = Nothing
                camDataDst = Nothing
                lst = Nothing
            End If

            ' No record is deleted here. bolDrSrcDel only reports that the move completed.
            If Not bolErr AndAlso _intExpMode = IClsDataExchange.enumExpMode.DataMoveFilesMove Then
                _bolDrSrcDel = True
            End If
            Return Not bolErr
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Prepares a dataset for XML. For each table it turns blank strings into DBNull, moves dates
    ''' into range and sets a null DATATYPE to 0. The order of the three steps does not matter
    ''' because they touch different column types: String, DateTime and Short.
    ''' </summary>
    Public Shared Sub DataSetSetDbNullAndDateTimeAndDatatype(ByRef ds As DataSet)
        ' Shared, so it works on any dataset without an instance. ExportToZip calls it before
        ' taking the XML.
        For Each dt As DataTable In ds.Tables
            DataTableSetDbNull(dt)
            DataTableSetDateTime(dt)
            DataTableSetDataType(dt)
        Next
    End Sub
    ''' <summary>
    ''' Only string columns that allow DBNull are touched. White-space-only values in columns that
    ''' do not allow nulls stay as they are.
    ''' </summary>
    Private Shared Sub DataTableSetDbNull(ByRef dt As DataTable)
        For Each dtc As DataColumn In dt.Columns
            ' Only String columns are checked.
            If dtc.DataType Is GetType(String) Then
                If dtc.AllowDBNull Then
                    For Each dr As DataRow In dt.Rows
                        If IsDBNull(dr.Item(dtc.ColumnName)) = False Then
                            ' For example, "  " becomes DBNull, while " A " is kept as it is.
                            If dr.Item(dtc.ColumnName).ToString.Trim.Length = 0 Then
                                dr.Item(dtc.ColumnName) = DBNull.Value
                            End If
                        End If
                    Next
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Unlike the command setters, out-of-range dates are not nulled but moved one hour inside the
    ''' bound. Anything before the lower bound becomes the lower bound plus one hour, and anything
    ''' after the upper bound becomes the upper bound minus one hour.
    ''' </summary>
    Private Shared Sub DataTableSetDateTime(ByRef dt As DataTable)
        ' The same bounds as in the command setters.
        Dim dtTmpMin As New DateTime(1753, 1, 1, 12, 0, 0)
        Dim dtTmpMax As New DateTime(9999, 12, 13, 11, 59, 59)
        For Each dtc As DataColumn In dt.Columns
            If dtc.DataType Is GetType(DateTime) Then
                For Each dr As DataRow In dt.Rows
                    If IsDBNull(dr.Item(dtc.ColumnName)) = False Then
                        Dim datReadTmp As DateTime = CType(dr.Item(dtc.ColumnName), DateTime)
                        If datReadTmp < dtTmpMin Then
                            ' The lower bound plus one hour stays inside the accepted range.
                            dr.Item(dtc.ColumnName) = dtTmpMin.AddHours(+1)
                        ElseIf datReadTmp > dtTmpMax Then
                            dr.Item(dtc.ColumnName) = dtTmpMax.AddHours(-1)
                        End If
                    End If
                Next
            End If
        Next
    End Sub
    ''' <summary>
    ''' Applies only to tables named NcData or Data in any case, and only to a Short column named
    ''' DataType, where DBNull becomes 0.
    ''' </summary>
    Private Shared Sub DataTableSetDataType(ByRef dt As DataTable)
        ' The table name is compared in lower case, so NcData, NCDATA and ncdata all match.
        If dt.TableName.ToLower = "ncdata" Or dt.TableName.ToLower = "data" Then
            For Each dtc As DataColumn In dt.Columns
                If dtc.DataType Is GetType(Short) Then
                    If dtc.ColumnName.ToLower = "datatype" Then
                        For Each dr As DataRow In dt.Rows
                            If IsDBNull(dr.Item(dtc.ColumnName)) Then
                                ' 0 is stored into the Short column in place of DBNull.
                                dr.Item(dtc.ColumnName) = 0
                            End If
                        Next
                    End If
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Database export with optional remapping: an XML schema file at strExpDsNcDataSchema can
    ''' rename columns and machines for the destination. Source-side writes (archive flag, comment,
    ''' delete) always use strFilenameSrc, and destination writes use strFilenameDst.
    ''' </summary>
    Public Function ExportToDb(strFilenameSrc As String, objMyTask As MyTask, pce As LorvotroProgressChangedEventArgs) As Boolean Implements IClsDataExchange.ExportToDb
        ' Runs the same checks as ExportToDbOrginal. The difference is that source and destination
        ' names can differ, either through the mapping file or through recasing.
        Try
            ' Check if Filelock Process Src 
            _bolDrSrcUpd = False
            _bolDrSrcDel = False
            _bolDrSrcFilesDel = False
            Dim bolErr As Boolean = False
            SetCmdParaValue(_dbCmdSrcDSel, "Filename", strFilenameSrc)
            Dim dtSrcD As New DataTable
            dtSrcD.Load(_dbCmdSrcDSel.ExecuteReader())
            If dtSrcD.Rows.Count = 0 Then
                bolErr = True
                _dtLog.Add(strFilenameSrc, clsGlobal.Rm.GetString("Msg_DtRowDMissingSrc", "Datensatz '{0}' fehlt in der Quell-Datenbank!", New Object() {strFilenameSrc}))
            End If
            If bolErr Then Return False

            Dim strSrcM As String = dtSrcD.Rows(0).Item("Machine")
            SetCmdParaValue(_dbCmdSrcMSel, "Machine", strSrcM)
            Dim dtSrcM As New DataTable
            dtSrcM.Load(_dbCmdSrcMSel.ExecuteReader())
            If dtSrcM.Rows.Count = 0 Then
                bolErr = True
                _dtLog.Add(strFilenameSrc, clsGlobal.Rm.GetString("Msg_DtRowMMissingSrc", "Maschine '{0}' fehlt in der Quell-Datenbank!", New Object() {strFilenameSrc}))
            End If
            If bolErr Then Return False
            CheckFileLockSrc(strFilenameSrc, bolErr)
            If bolErr Then Return False

            Dim objCamData As New JalleLia.CamData(clsGlobal.Country, dtSrcD.Rows(0), dtSrcM.Rows(0))
            ' Check if Filelock Process TaskID Src
            Dim strPath As String = objCamData.GetFile("FullFileJob")
            CheckFileLockTaskIdSrc(strFilenameSrc, strPath, bolErr)
            If bolErr Then Return False

            Dim CamDataType As JalleLia.enumCamDataType = objCamData.NcDataType
            Dim iniDataArchive As Integer = CInt(objCamData.GetVal("DataArchive", 0))
            Dim iniReleased As Integer = CInt(objCamData.GetVal("Released", 0))
            Dim strDataComment As String = CStr(objCamData.GetVal("DataComment", ""))

            objCamData = Nothing
            If _intExpMode <> IClsDataExchange.enumExpMode.DataCopyFilesCopy And _intNstRecordDeleteMode = clsPGAllUsersSettings.enumNstMode.NstOn Then
                If CamDataType = enumCamDataType.Asm Then
                    SetCmdParaValue(_dbCmdSrcNstPrtAsmCnt, "ASMPRTFILENAME", strFilenameSrc)
                    Dim intTmpCount As Integer = CInt(_dbCmdSrcNstPrtAsmCnt.ExecuteScalar)
                    If intTmpCount > 0 Then
                        ' Filter used in Nst-Table as part kzasmpartfilename
                        _dtLog.Add(strFilenameSrc, clsGlobal.Rm.GetString("Msg_NstRelAsm", "Zusammenbau"))
                        SetCmdParaValue(_dbCmdSrcNstPrtAsmSel, "ASMPRTFILENAME", strFilenameSrc)
                        Dim dbDr As DbDataReader = _dbCmdSrcNstPrtAsmSel.ExecuteReader
                        While dbDr.Read
                            If _intExpMode = IClsDataExchange.enumExpMode.DataCopyFilesMove Or _intExpMode = IClsDataExchange.enumExpMode.DataMoveFilesMove Then bolErr = True
                            _dtLog.Add(strFilenameSrc, vbTab & dbDr.GetString(0))
                        End While
                        dbDr.Close()
                    End If
                    SetCmdParaValue(_dbCmdSrcNstPrtOrdCnt, "ORDPRTFILENAME", strFilenameSrc)
                    intTmpCount = CInt(_dbCmdSrcNstPrtOrdCnt.ExecuteScalar)
                    If intTmpCount > 0 Then
                        ' Filter used in Nst-Table as part kzordpartfilename
                        _dtLog.Add(strFilenameSrc, clsGlobal.Rm.GetString("Msg_NstRelOrd", "Auftrag"))
                        SetCmdParaValue(_dbCmdSrcNstPrtOrdSel, "ORDPRTFILENAME", strFilenameSrc)
                        Dim dbDr As DbDataReader = _dbCmdSrcNstPrtOrdSel.ExecuteReader
                        While dbDr.Read
                            If _intExpMode = IClsDataExchange.enumExpMode.DataCopyFilesMove Or _intExpMode = IClsDataExchange.enumExpMode.DataMoveFilesMove Then bolErr = True
                            _dtLog.Add(strFilenameSrc, vbTab & dbDr.GetString(0))
                        End While
                        dbDr.Close()
                    End If
                    SetCmdParaValue(_dbCmdSrcNstPrtPrgCnt, "PRGPRTFILENAME", strFilenameSrc)
                    intTmpCount = CInt(_dbCmdSrcNstPrtPrgCnt.ExecuteScalar)
                    If intTmpCount > 0 Then
                        ' Filter used in Nst-Table as part kzprgfilename
                        _dtLog.Add(strFilenameSrc, clsGlobal.Rm.GetString("Msg_NstRelPrg", "Programm"))
                        SetCmdParaValue(_dbCmdSrcNstPrtPrgSel, "PRGPRTFILENAME", strFilenameSrc)
                        Dim dbDr As DbDataReader = _dbCmdSrcNstPrtPrgSel.ExecuteReader
                        While dbDr.Read
                            If _intExpMode = IClsDataExchange.enumExpMode.DataCopyFilesMove Or _intExpMode = IClsDataExchange.enumExpMode.DataMoveFilesMove Then bolErr = True
                            _dtLog.Add(strFilenameSrc, vbTab & dbDr.GetString(0))
                        End While
                        dbDr.Close()
                    End If

                ElseIf CamDataType = enumCamDataType.Ord Then
                    SetCmdParaValue(_dbCmdSrcNstAsmOrdCnt, "ORDASMFILENAME", strFilenameSrc)
                    Dim intTmpCount As Integer = CInt(_dbCmdSrcNstAsmOrdCnt.ExecuteScalar)
                    If intTmpCount > 0 Then
                        ' Filter used in Nst-Table as part kzordpartfilename
                        _dtLog.Add(strFilenameSrc, clsGlobal.Rm.GetString("Msg_NstRelOrd", "Auftrag"))
                        SetCmdParaValue(_dbCmdSrcNstAsmOrdSel, "ORDASMFILENAME", strFilenameSrc)
                        Dim dbDr As DbDataReader = _dbCmdSrcNstAsmOrdSel.ExecuteReader
                        While dbDr.Read
                            If _intExpMode = IClsDataExchange.enumExpMode.DataCopyFilesMove Or _intExpMode = IClsDataExchange.enumExpMode.DataMoveFilesMove Then bolErr = True
                            _dtLog.Add(strFilenameSrc, vbTab & dbDr.GetString(0))
                        End While
                        dbDr.Close()
                    End If
                    SetCmdParaValue(_dbCmdSrcNstAsmPrgCnt, "PRGASMFILENAME", strFilenameSrc)
                    intTmpCount = CInt(_dbCmdSrcNstAsmPrgCnt.ExecuteScalar)
                    If intTmpCount > 0 Then
                        ' Filter used in Nst-Table as part kzprgfilename
                        _dtLog.Add(strFilenameSrc, clsGlobal.Rm.GetString("Msg_NstRelPrg", "Programm"))
                        SetCmdParaValue(_dbCmdSrcNstAsmPrgSel, "PRGASMFILENAME", strFilenameSrc)
                        Dim dbDr As DbDataReader = _dbCmdSrcNstAsmPrgSel.ExecuteReader
                        While dbDr.Read
                            If _intExpMode = IClsDataExchange.enumExpMode.DataCopyFilesMove Or _intExpMode = IClsDataExchange.enumExpMode.DataMoveFilesMove Then bolErr = True
                            _dtLog.Add(strFilenameSrc, vbTab & dbDr.GetString(0))
                        End While
                        dbDr.Close()
                    End If
                ElseIf CamDataType = enumCamDataType.Prg Then
                    SetCmdParaValue(_dbCmdSrcNstOrdPrgCnt, "PRGORDFILENAME", strFilenameSrc)
                    Dim intTmpCount As Integer = CInt(_dbCmdSrcNstOrdPrgCnt.ExecuteScalar)
                    If intTmpCount > 0 Then
                        ' Filter used in Nst-Table as part kzprgfilename
                        _dtLog.Add(strFilenameSrc, clsGlobal.Rm.GetString("Msg_NstRelPrg", "Programm"))
                        SetCmdParaValue(_dbCmdSrcNstOrdPrgSel, "PRGORDFILENAME", strFilenameSrc)
                        Dim dbDr As DbDataReader = _dbCmdSrcNstOrdPrgSel.ExecuteReader
                        While dbDr.Read
                            If _intExpMode = IClsDataExchange.enumExpMode.DataCopyFilesMove Or _intExpMode = IClsDataExchange.enumExpMode.DataMoveFilesMove Then bolErr = True
                            _dtLog.Add(strFilenameSrc, vbTab & dbDr.GetString(0))
                        End While
                        dbDr.Close()
                    End If
                End If
            End If
            If bolErr Then Return False

            ' ### Dst Filename and Machinename different
            Dim strFilenameDst As String = strFilenameSrc
            Dim strSrcMDst As String = strSrcM
            ' Working copies keep the source rows unchanged, because the source CamData built from
            ' them locates the files to copy.
            Dim dtSrcMDst As DataTable = dtSrcM.Copy
            Dim dtSrcDDst As DataTable = dtSrcD.Copy
            If _strExpDsNcDataSchema IsNot Nothing AndAlso File.Exists(_strExpDsNcDataSchema) Then
                ' ### Filename
                Dim dsSchema As New clsDsDataExchangeSchema
                ' Read again for every record, so edits to the mapping file take effect from the
                ' next record.
                dsSchema.ReadXml(_strExpDsNcDataSchema)
                dsSchema.AcceptChanges()
                ' Each DtColumn row copies ColumnSrc into ColumnDst of the destination row. When
                ' the target is Filename or ProgramNumber and the source is CreateDate or
                ' LastEditDate, the date is turned into text. Key mode 4 gives yyMMddHHmmss (12
                ' digits); any other mode gives yyyyMMdd_HHmmss (15 characters).
                For Each dtrDtColumn As DataRow In dsSchema.Tables("DtColumn").Rows
                    Dim strColSrc As String = dtrDtColumn.Item("ColumnSrc").ToString
                    Dim strColDst As String = dtrDtColumn.Item("ColumnDst").ToString
                    If strColDst.Equals("Filename", StringComparison.CurrentCultureIgnoreCase) Or strColDst.Equals("ProgramNumber", StringComparison.CurrentCultureIgnoreCase) Then
                        If strColSrc.Equals("CreateDate", StringComparison.CurrentCultureIgnoreCase) Or strColSrc.Equals("LastEditDate", StringComparison.CurrentCultureIgnoreCase) Then
                            ' The date comes from the unmapped source row.
                            Dim datMy As DateTime = CType(dtSrcD.Rows(0).Item(strColSrc), DateTime)
                            If _intPrimaryKeyMode = clsPGAllUsersSettings.enumPrimaryKeyMode.DateShortTime Then
                                dtSrcDDst.Rows(0).Item(strColDst) = datMy.ToString("yyMMddHHmmss")
                            Else
                                dtSrcDDst.Rows(0).Item(strColDst) = datMy.ToString("yyyyMMdd_HHmmss")
                            End If
                        Else
                            ' Other columns are copied as they are, so a mapping can also copy one
                            ' column into another or overwrite one.
                            dtSrcDDst.Rows(0).Item(strColDst) = dtSrcD.Rows(0).Item(strColSrc)
                        End If
                    Else
                        dtSrcDDst.Rows(0).Item(strColDst) = dtSrcD.Rows(0).Item(strColSrc)
                    End If
                Next
                dtSrcDDst.AcceptChanges()
                ' The destination filename is whatever the mapping left in Filename. Without a
                ' mapping for that column, it stays the source name.
                strFilenameDst = dtSrcDDst.Rows(0).Item("Filename")
                ' ### Machinename
                strSrcMDst = strSrcM
                ' Rows.Find needs a primary key on DtMachine. A machine without a mapping keeps
                ' its source name.
                Dim drMachineLink As DataRow = dsSchema.Tables("DtMachine").Rows.Find(strSrcM)
                If drMachineLink IsNot Nothing Then
                    ' MachineDst is written into both destination rows, so the NCDATA row points
                    ' to the mapped machine.
                    strSrcMDst = drMachineLink.Item("MachineDst").ToString
                    dtSrcMDst.Rows(0).Item("Machine") = strSrcMDst
                    dtSrcDDst.Rows(0).Item("Machine") = strSrcMDst
                End If
                dtSrcMDst.AcceptChanges()
            End If

            ' ### Adjust Character Casing
            If _intPrimaryKeyCharacterCasing = CharacterCasing.Lower Then
                strSrcMDst = strSrcMDst.ToLower
                strFilenameDst = strFilenameDst.ToLower
                ' The machine and filename columns are set from the recased destination names
                ' rather than recased in place.
                dtSrcMDst.Rows(0)("MACHINE") = strSrcMDst
                dtSrcDDst.Rows(0)("MACHINE") = strSrcMDst
                dtSrcDDst.Rows(0)("FILENAME") = strFilenameDst
                dtSrcDDst.Rows(0)("PROGRAMNUMBER") = dtSrcDDst.Rows(0)("PROGRAMNUMBER").ToString.ToLower
            ElseIf _intPrimaryKeyCharacterCasing = CharacterCasing.Upper Then
                strSrcMDst = strSrcMDst.ToUpper
                strFilenameDst = strFilenameDst.ToUpper
                dtSrcMDst.Rows(0)("MACHINE") = strSrcMDst
                dtSrcDDst.Rows(0)("MACHINE") = strSrcMDst
                dtSrcDDst.Rows(0)("FILENAME") = strFilenameDst
                dtSrcDDst.Rows(0)("PROGRAMNUMBER") = dtSrcDDst.Rows(0)("PROGRAMNUMBER").ToString.ToUpper
            End If

            ' Check if D was already INSERTED sometime in this Method before - just return true 
            SetCmdParaValue(_dbCmdDstDCnt, "Filename", strFilenameDst)
            ' Counted with the destination filename.
            Dim intCountD As Integer = CInt(_dbCmdDstDCnt.ExecuteScalar)
            If intCountD = 1 And _intExpRowModeD = IClsDataExchange.enumExpRowModeD.Add Then
                ' Skip messages are keyed by the destination filename, while the machine-missing
                ' and row-missing messages below are keyed by the source filename, so LogToKey
                ' must be called with the matching name. Both names are joined with a semicolon,
                ' for example P100;P200.
                _dtLog.Add(strFilenameDst, clsGlobal.Rm.GetString("Msg_ExportToDbFilenameIsIgnore", "Dateiname: '{0}' wird ignoriert!", New Object() {strFilenameSrc & ";" & strFilenameDst}))
                Return True
            End If
            If intCountD = 0 And _intExpRowModeD = IClsDataExchange.enumExpRowModeD.Update Then
                _dtLog.Add(strFilenameDst, clsGlobal.Rm.GetString("Msg_ExportToDbFilenameIsMissing", "Dateiname: '{0}' fehlt!", New Object() {strFilenameSrc & ";" & strFilenameDst}))
                Return True
            End If

            Dim aryDir(2) As String
            If _intDirDefaultMode = IClsDataExchange.enumExpDirDefaultMode.DirDefM Then
                aryDir(0) = EvteVik.EvteVik.PathCombine(_strDstDir, "$(Machine)\Job")
                aryDir(1) = EvteVik.EvteVik.PathCombine(_strDstDir, "$(Machine)\Nc")
                aryDir(2) = EvteVik.EvteVik.PathCombine(_strDstDir, "$(Machine)\Opt")
            Else
                aryDir(0) = EvteVik.EvteVik.PathCombine(_strDstDir, "$(Filename)\Job")
                aryDir(1) = EvteVik.EvteVik.PathCombine(_strDstDir, "$(Filename)\Nc")
                aryDir(2) = EvteVik.EvteVik.PathCombine(_strDstDir, "$(Filename)\Opt")
            End If


            ' Check if M was already tried to INSERT sometime in the past
            SetCmdParaValue(_dbCmdDstMCnt, "Machine", strSrcMDst)
            ' Counted with the mapped machine name, and _lstDstM records mapped names.
            Dim intCountM As Integer = CInt(_dbCmdDstMCnt.ExecuteScalar)
            If intCountM = 0 And (_intExpRowModeM And IClsDataExchange.enumExpRowModeD.Add) = IClsDataExchange.enumExpRowModeD.Add Then
                If _lstDstM.Contains(strSrcMDst, StringComparer.CurrentCultureIgnoreCase) = False Then
                    SetCmdParaValues(_dbCmdDstMIns, dtSrcMDst.Rows(0))
                    SetCmdParaValue(_dbCmdDstMIns, "PepsDirectory", aryDir(0))
                    SetCmdParaValue(_dbCmdDstMIns, "NcDirectory", aryDir(1))
                    SetCmdParaValue(_dbCmdDstMIns, "OptNcDirectory", aryDir(2))
                    _dbCmdDstMIns.Transaction = _DbCnnDst.BeginTransaction
                    Try
                        intCountM = _dbCmdDstMIns.ExecuteNonQuery
                        _dbCmdDstMIns.Transaction.Commit()
                        _lstDstM.Add(strSrcMDst)
                    Catch ex As Exception
                        _dbCmdDstMIns.Transaction.Rollback()
                        Throw
                    End Try
                End If
            End If
            If intCountM = 0 Then
                ' Both the source and destination machine names are shown, joined with a
                ' semicolon.
                _dtLog.Add(strFilenameSrc, clsGlobal.Rm.GetString("Msg_ExportToDbMachineIsMissing", "Maschine: '{0}' fehlt im Ziel-Datenbank!", New Object() {strSrcM & ";" & strSrcMDst}))
                Return True
            End If
            If intCountD = 0 And (_intExpRowModeD And IClsDataExchange.enumExpRowModeD.Add) = IClsDataExchange.enumExpRowModeD.Add Then
                ' The mapped copy is inserted or updated, and the source rows stay unchanged.
                SetCmdParaValues(_dbCmdDstDIns, dtSrcDDst.Rows(0))
                _dbCmdDstDIns.Transaction = _DbCnnDst.BeginTransaction
                Try
                    intCountD = _dbCmdDstDIns.ExecuteNonQuery
                    _dbCmdDstDIns.Transaction.Commit()
                Catch ex As Exception
                    _dbCmdDstDIns.Transaction.Rollback()
                    Throw
                End Try
            ElseIf (_intExpRowModeD And IClsDataExchange.enumExpRowModeD.Update) = IClsDataExchange.enumExpRowModeD.Update Then
                SetCmdParaValues(_dbCmdDstDUpd, dtSrcDDst.Rows(0))
                _dbCmdDstDUpd.Transaction = _DbCnnDst.BeginTransaction
                Try
                    intCountD = _dbCmdDstDUpd.ExecuteNonQuery
                    _dbCmdDstDUpd.Transaction.Commit()
                Catch ex As Exception
                    _dbCmdDstDUpd.Transaction.Rollback()
                    Throw
                End Try
            End If
            If intCountD = 0 Then
                _dtLog.Add(strFilenameSrc, clsGlobal.Rm.GetString("Msg_ExportToDbFilenameIsMissing", "Dateiname: '{0}' fehlt im Ziel-Datenbank!", New Object() {strFilenameSrc & ";" & strFilenameDst}))
                Return True
            End If
            ' Read back by the destination names, so the destination CamData uses the new paths.
            SetCmdParaValue(_dbCmdDstDSel, "Filename", strFilenameDst)
            Dim dtDstD As New DataTable
            dtDstD.Load(_dbCmdDstDSel.ExecuteReader())
            If dtDstD.Rows.Count = 0 Then Return True

            SetCmdParaValue(_dbCmdMDstSel, "Machine", strSrcMDst)
            Dim dtDstM As New DataTable
            dtDstM.Load(_dbCmdMDstSel.ExecuteReader())
            If dtDstM.Rows.Count = 0 Then Return True

            If (_bolFileCopyJob Or _bolFileCopyNc) Then
                Dim camDataSrc As New JalleLia.CamData(clsGlobal.Country, dtSrcD.Rows(0), dtSrcM.Rows(0))
                If Not camDataSrc.HasRefElectrode Then
                    Dim camFilesSrc As New CamFiles(camDataSrc, clsGlobal.Depth, clsGlobal.FileSearchMode, objMyTask, pce)
                    Dim camDataDst As New JalleLia.CamData(clsGlobal.Country, dtDstD.Rows(0), dtDstM.Rows(0))
                    Dim lst As List(Of List(Of String)) = camFilesSrc.GetCamFilesCopy(camDataDst, True, True, _intFileRenameMode, _intFileRenameModeDat, _intDatStructurMode)
                    Dim lstFilesError As New List(Of String)
                    Dim status As enumCamIoStatus = EvteVik.EvteVik.FilesCopy(lst, _overWriteIterate, _overWrite, _errIterate, _errIgnore, lstFilesError, Nothing)
                    bolErr = lstFilesError.Count <> 0
                    If bolErr Then _dtLog.Add(camDataSrc.Filename, String.Join(vbCrLf, lstFilesError.ToArray))
                    If status = enumCamIoStatus.Cancel Then
                        _cancelAll = True
                    ElseIf status = enumCamIoStatus.Successful AndAlso (_intExpMode = IClsDataExchange.enumExpMode.DataCopyFilesMove Or _intExpMode = IClsDataExchange.enumExpMode.DataMoveFilesMove) Then
                        ' Delete files
                        Dim lstFiles As List(Of String) = camFilesSrc.GetLstFileWithoutZipEntries()
                        Dim lstFilesError2 As New List(Of String)
                        Dim status2 As enumCamIoStatus = EvteVik.EvteVik.FilesDelete(lstFiles, False, False, False, lstFilesError2)
                        bolErr = lstFilesError2.Count <> 0
                        If bolErr Then _dtLog.Add(camDataSrc.Filename, String.Join(vbCrLf, lstFilesError2.ToArray))
                        If status2 = enumCamIoStatus.Cancel Then
                            _cancelAll = True
                        ElseIf status2 = enumCamIoStatus.Successful Then
                            _bolDrSrcFilesDel = True
                            EvteVik.EvteVik.DirectoriesDelete(camFilesSrc.lstDirDel)
                        End If
                    End If
                    If _cancelAll Then Return True
                    camFilesSrc = Nothing
                    camDataSrc = Nothing
                    camDataDst = Nothing
                    lst = Nothing
                End If
            End If
            If Not bolErr Then
                If _intExpMode = IClsDataExchange.enumExpMode.DataCopyFilesMove Then
                    If Not bolErr Then
                        ' The archive flag goes to the source row found by its original name, not
                        ' the mapped destination name.
                        SetCmdParaValue(_dbCmdSrcDUpdDataArchive, "DATAARCHIVE", True)
                        SetCmdParaValue(_dbCmdSrcDUpdDataArchive, "FILENAME", strFilenameSrc)
                        _dbCmdSrcDUpdDataArchive.Transaction = _DbCnnSrc.BeginTransaction
                        Try
                            _dbCmdSrcDUpdDataArchive.ExecuteNonQuery()
                            _dbCmdSrcDUpdDataArchive.Transaction.Commit()
                            _bolDrSrcUpd = True
                        Catch ex As Exception
                            _dbCmdSrcDUpdDataArchive.Transaction.Rollback()
                            Throw
                        End Try
                    End If
                End If
                If (_intExpMode = IClsDataExchange.enumExpMode.DataCopyFilesCopy Or _intExpMode = IClsDataExchange.enumExpMode.DataCopyFilesMove) And Not String.IsNullOrEmpty(_strSrcDataComment) Then
                    ' Update DataComment
                    If Not bolErr Then
                        If strDataComment.Length = 0 Then
                            strDataComment = _strSrcDataComment
                        Else
                            strDataComment = strDataComment & vbCrLf & _strSrcDataComment
                        End If
                        SetCmdParaValue(_dbCmdSrcDUpdDataCommand, "DataComment", strDataComment)
                        SetCmdParaValue(_dbCmdSrcDUpdDataCommand, "FILENAME", strFilenameSrc)
                        _dbCmdSrcDUpdDataCommand.Transaction = _DbCnnSrc.BeginTransaction
                        Try
                            _dbCmdSrcDUpdDataCommand.ExecuteNonQuery()
                            _dbCmdSrcDUpdDataCommand.Transaction.Commit()
                            _bolDrSrcUpd = True
                        Catch ex As Exception
                            _dbCmdSrcDUpdDataCommand.Transaction.Rollback()
                            Throw
                        End Try
                    End If
                End If
                If (_intExpMode = IClsDataExchange.enumExpMode.DataMoveFilesMove) Then
                    If Not bolErr Then
                        ' The source record is deleted by its original name and type.
                        clsNst.NstPrgDelete(_DbDcSrc.Pf, _DbDcSrc.CnnStr, strFilenameSrc, CamDataType)
                        _bolDrSrcDel = True
                    End If
                End If

            End If
            ' As in the other exports, destination rows already written stay in place when the
            ' file step fails.
            Return Not bolErr
        Catch ex As Exception
            Throw
        End Try
    End Function
End Class
