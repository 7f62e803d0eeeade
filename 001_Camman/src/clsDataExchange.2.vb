Imports JalleLia
Imports EvteVik

''' <summary>
''' Moves NC data records between a source database, a destination database, plain folders and zip
''' files. A record is one NCDATA row found by FILENAME, plus the MACHINE row it names and the files
''' that CamData and CamFiles find for that pair. DbDcSrcInit and then DbDcDstInit or
''' DbDcDstInitWithoutSrc open the connections and build every command once. The public export and
''' import methods then handle one record per call and reuse those commands with new parameter
''' values. Each call writes its messages to one shared log, sets the result flags and may set
''' CancelAll, and Dispose closes everything, the log included.
''' </summary>
Public Class clsDataExchange
    Implements IDisposable
    ''' <summary>
    ''' ExportToDb, ImportFromZip and ImportFiles add to this list after a committed machine insert.
    ''' Only Dispose clears it, so over a batch of calls on one instance a machine is inserted at
    ''' most once.
    ''' </summary>
    Private _lstDstM As List(Of String)
    ''' <summary>
    ''' Every method writes here under a key, mostly the record name. LogToKey reads rows back by
    ''' their key and txt columns, HasErros counts them and the two ShowDialog methods display them.
    ''' </summary>
    Private _dtLog As clsDtLog
    ''' <summary>
    ''' Sent as the USERID parameter and _strWsId as the WSID parameter of all four lock queries.
    ''' </summary>
    Private _strUserId As String
    Private _strWsId As String
    Private _intDirDepth As Integer = -1
    ''' <summary>
    ''' Lower or Upper makes ExportToDb, ExportToZip, ImportFromZip and ImportFiles re-case MACHINE,
    ''' FILENAME and PROGRAMNUMBER before writing. Any other value leaves them as they were read.
    ''' </summary>
    Private _intPrimaryKeyCharacterCasing As CharacterCasing
    ''' <summary>
    ''' When True, ExportFilesToDirNc and ExportSelFilesToDirNc also require a nonzero Released
    ''' value. No other method reads this field.
    ''' </summary>
    Private _bolDataReleased As Boolean = True
    ''' <summary>
    ''' This is compared only with NstOn. Any other value skips the nesting-link checks in
    ''' ExportToDb, ExportToZip and ExportToRecycleBin.
    ''' </summary>
    Private _intNstRecordDeleteMode As clsPGAllUsersSettings.enumNstMode = clsPGAllUsersSettings.enumNstMode.NstOff


    ''' <summary>
    ''' These four flags are passed unchanged to EvteVik.FilesCopy and ZipUncompressDb, and the two
    ''' error flags also go to ZipCompressDs. This class only stores them; how overwriting and
    ''' errors are handled is decided inside those calls.
    ''' </summary>
    Private _overWriteIterate As Boolean = False
    Private _overWrite As Boolean = False
    Private _errIterate As Boolean = False
    Private _errIgnore As Boolean = False
    Private _cancelAll As Boolean


    ''' <summary>
    ''' Must be assigned through DbDcSrc before DbDcSrcInit. It supplies the connection string and
    ''' the NcDataIsTable and IsDbReadOnly flags, and its Pf and CnnStr are handed to
    ''' clsNst.NstPrgDelete when a source record is removed.
    ''' </summary>
    Private _DbDcSrc As BrariTro.BrariTroCls = Nothing
    ''' <summary>
    ''' One connection serves every source command. Because of that, each data reader in the export
    ''' methods is closed before the next command runs. Each source write also opens its own
    ''' transaction and commits or rolls it back before the next one begins.
    ''' </summary>
    Private _DbCnnSrc As System.Data.Common.DbConnection
    ''' <summary>
    ''' Must be assigned through DbDcDst before DbDcDstInit or DbDcDstInitWithoutSrc.
    ''' </summary>
    Private _DbDcDst As BrariTro.BrariTroCls = Nothing
    ''' <summary>
    ''' Shared by every destination command in the same way _DbCnnSrc is shared by the source
    ''' commands, with one transaction per write.
    ''' </summary>
    Private _DbCnnDst As System.Data.Common.DbConnection
    Private _strDstDir As String
    Private _strExpFileExts As String
    Private _bolNstRelDel As Boolean = True

    ''' <summary>
    ''' This decides what happens to the source after a successful copy in ExportToDb.
    ''' DataCopyFilesCopy leaves source files and row in place apart from the DATACOMMENT append.
    ''' DataCopyFilesMove deletes the source files and sets DATAARCHIVE. DataMoveFilesMove deletes
    ''' the source files and then the source record. Any mode other than DataCopyFilesCopy also
    ''' turns on the nesting-link check when NstRecordDeleteMode is NstOn.
    ''' </summary>
    Private _intExpMode As enumExpMode = enumExpMode.DataCopyFilesCopy
    Private _intExpDirMode As enumExpDirMode = enumExpDirMode.DbExpDir
    ''' <summary>
    ''' Equality with Add alone or Update alone decides when an existing or missing destination
    ''' record is skipped. The bit tests with Add and with Update then choose between insert and
    ''' update.
    ''' </summary>
    Private _intExpRowModeD As enumExpRowModeD = enumExpRowModeD.AddUpdate
    ''' <summary>
    ''' Nothing gives the enum's zero value here. Only the Add bit of this mode is ever tested, to
    ''' decide whether a destination machine that is missing may be inserted.
    ''' </summary>
    Private _intExpRowModeM As enumExpRowModeD = Nothing
    Private _bolDrSrcUpd As Boolean = False
    ''' <summary>
    ''' Set after clsNst.NstPrgDelete in ExportToDb, ExportToZip and ExportToRecycleBin.
    ''' ImportFromZip and ImportFiles set it in DataMoveFilesMove without deleting any row
    ''' themselves.
    ''' </summary>
    Private _bolDrSrcDel As Boolean = False
    Private _bolDrSrcFilesDel As Boolean = False
    ''' <summary>
    ''' Chooses the table of the source DELETE command built in DbDcSrcInit.
    ''' </summary>
    Private _bolIsTableSrc As Boolean = False
    Private _bolIsTableDst As Boolean = False
    ''' <summary>
    ''' Starts True, so the source counts as read-only until DbDcSrcInit copies the real value. Only
    ''' the DNCDATE stamps in the two NC export methods check it.
    ''' </summary>
    Private _bolIsDbReadOnlySrc As Boolean = True
    ''' <summary>
    ''' Both rename modes are handed to CamFiles.GetCamFilesCopy in ExportToDb, ExportToZip,
    ''' ImportFromZip and ImportFiles. The folder-copy methods do not use them.
    ''' </summary>
    Private _intFileRenameMode As enumCamFileRenameMode = enumCamFileRenameMode.Nothing
    Private _intFileRenameModeDat As enumCamFileRenameMode = enumCamFileRenameMode.Nothing
    ''' <summary>
    ''' The file step of ExportToDb, ExportToZip, ImportFromZip and ImportFiles runs when either
    ''' flag is True. Neither flag is passed on to the copy helpers.
    ''' </summary>
    Private _bolFileCopyJob As Boolean = True
    Private _bolFileCopyNc As Boolean = True
    ''' <summary>
    ''' Passed as the layout mode to GetCamFilesCopy and GetCamFilesCopyToDir, except in
    ''' ExportSelFilesToDirNc, which passes 0.
    ''' </summary>
    Private _intDatStructurMode As enumCamDatStructurMode = enumCamDatStructurMode.HmsRidDatkz2
    Private _strSrcDataComment As String
    ''' <summary>
    ''' With DirDefM, new destination machine folders go under a $(Machine) subfolder of strDstDir,
    ''' and any other value uses $(Filename). Only ExportToDb and ImportFromZip read this field.
    ''' </summary>
    Private _intDirDefaultMode As enumExpDirDefaultMode = enumExpDirDefaultMode.DirDefT
    ''' <summary>
    ''' Used only for its GetStrDataColumns column lists. These fix the columns that every SELECT
    ''' here reads, the schema reads included.
    ''' </summary>
    Private _objDs As clsDsNcData = New clsDsNcData
    ''' <summary>
    ''' Schema tables from GetDataTableSchema, one row per column and keyed on ColumnName. The
    ''' source ones also act as filters: destination insert and update commands keep only the
    ''' columns that the matching source schema has.
    ''' </summary>
    Private _DtSrcDShm As DataTable
    Private _DtSrcMShm As DataTable
    Private _DtDstDShm As DataTable
    Private _DtDstMShm As DataTable
    ''' <summary>
    ''' Each command is built once by the init methods, with typed parameters, and reused for every
    ''' record. Calls only change parameter values through SetCmdParaValue or SetCmdParaValues. Cnt
    ''' commands return a COUNT(*), Sel commands a row set, and Ins and Upd commands write.
    ''' </summary>
    Private _dbCmdDstMCnt As System.Data.Common.DbCommand
    Private _dbCmdDstMIns As System.Data.Common.DbCommand
    Private _dbCmdMDstSel As System.Data.Common.DbCommand
    Private _dbCmdDstDCnt As System.Data.Common.DbCommand
    Private _dbCmdDstDIns As System.Data.Common.DbCommand
    Private _dbCmdDstDUpd As System.Data.Common.DbCommand
    Private _dbCmdDstDSel As System.Data.Common.DbCommand
    Private _dbCmdSrcMSel As System.Data.Common.DbCommand
    Private _dbCmdSrcDSel As System.Data.Common.DbCommand
    ''' <summary>
    ''' Deletes from NCDATA or DATA by FILENAME. Only ImportFromDbDeleteDr uses it.
    ''' </summary>
    Private _dbCmdSrcDDel As System.Data.Common.DbCommand
    ''' <summary>
    ''' The three single-column updates on the source NCDATA row. DNCDATE is written after an NC
    ''' export, DATAARCHIVE after copy-and-move in ExportToDb, and DATACOMMENT when
    ''' strSrcDataComment is set.
    ''' </summary>
    Private _dbCmdSrcDUpdDncDate As System.Data.Common.DbCommand
    Private _dbCmdSrcDUpdDataArchive As System.Data.Common.DbCommand
    Private _dbCmdSrcDUpdDataCommand As System.Data.Common.DbCommand
    ''' <summary>
    ''' Schemas for the two lock tables and the three nesting link tables. They are read only to
    ''' give the parameters of the commands below their types and sizes.
    ''' </summary>
    Private _DtSrcL1Shm As DataTable
    Private _DtSrcL2Shm As DataTable
    Private _DtSrcNstAsmShm As DataTable
    Private _DtSrcNstOrdShm As DataTable
    Private _DtSrcNstPrtShm As DataTable
    ''' <summary>
    ''' Lock checks come in pairs: the Cnt command tests for a foreign lock and the Sel command
    ''' reads who holds it. L1 queries FILELOCK by record name, and L2 queries FILELOCKTASKID by the
    ''' job file path.
    ''' </summary>
    Private _dbCmdSrcL1Cnt As System.Data.Common.DbCommand
    Private _dbCmdSrcL1Sel As System.Data.Common.DbCommand
    Private _dbCmdSrcL2Cnt As System.Data.Common.DbCommand
    Private _dbCmdSrcL2Sel As System.Data.Common.DbCommand
    ''' <summary>
    ''' Nesting link pairs, created only when bolNstRelDel was True during DbDcSrcInit. Each Cnt
    ''' counts the link rows that name the record in one column of NESTASM, NESTORD or NESTPRGPRT.
    ''' Its Sel partner lists the distinct file names on the other side of those links.
    ''' </summary>
    Private _dbCmdSrcNstPrtAsmCnt As System.Data.Common.DbCommand
    Private _dbCmdSrcNstPrtAsmSel As System.Data.Common.DbCommand
    Private _dbCmdSrcNstPrtOrdCnt As System.Data.Common.DbCommand
    Private _dbCmdSrcNstPrtOrdSel As System.Data.Common.DbCommand
    Private _dbCmdSrcNstPrtPrgCnt As System.Data.Common.DbCommand
    Private _dbCmdSrcNstPrtPrgSel As System.Data.Common.DbCommand
    Private _dbCmdSrcNstAsmOrdCnt As System.Data.Common.DbCommand
    Private _dbCmdSrcNstAsmOrdSel As System.Data.Common.DbCommand
    Private _dbCmdSrcNstAsmPrgCnt As System.Data.Common.DbCommand
    Private _dbCmdSrcNstAsmPrgSel As System.Data.Common.DbCommand
    Private _dbCmdSrcNstOrdPrgCnt As System.Data.Common.DbCommand
    Private _dbCmdSrcNstOrdPrgSel As System.Data.Common.DbCommand
    ''' <summary>
    ''' The log holds notices as well as errors: skipped records, missing destination rows and
    ''' listed nesting links all add rows.
    ''' </summary>
    Public ReadOnly Property DtLog() As DataTable
        Get
            Return _dtLog
        End Get
    End Property
    ''' <summary>
    ''' Passed as the iterate-overwrite argument to FilesCopy and ZipUncompressDb.
    ''' </summary>
    Public Property OverWriteIterate() As Boolean
        Get
            Return Me._overWriteIterate
        End Get
        Set(ByVal value As Boolean)
            Me._overWriteIterate = value
        End Set
    End Property
    ''' <summary>
    ''' Passed as the overwrite argument to FilesCopy and ZipUncompressDb.
    ''' </summary>
    Public Property OverWrite() As Boolean
        Get
            Return Me._overWrite
        End Get
        Set(ByVal value As Boolean)
            Me._overWrite = value
        End Set
    End Property
    ''' <summary>
    ''' Passed to FilesCopy, ZipCompressDs and ZipUncompressDb.
    ''' </summary>
    Public Property ErrIterate() As Boolean
        Get
            Return Me._errIterate
        End Get
        Set(ByVal value As Boolean)
            Me._errIterate = value
        End Set
    End Property
    ''' <summary>
    ''' Passed to the same three calls as ErrIterate.
    ''' </summary>
    Public Property ErrIgnore() As Boolean
        Get
            Return Me._errIgnore
        End Get
        Set(ByVal value As Boolean)
            Me._errIgnore = value
        End Set
    End Property
    ''' <summary>
    ''' This is set when the user cancels a file operation. Nothing in these methods resets it, so a
    ''' batch loop can stop on it.
    ''' </summary>
    Public ReadOnly Property CancelAll() As Boolean
        Get
            Return _cancelAll
        End Get
    End Property
    ''' <summary>
    ''' Assign before DbDcSrcInit. Dispose sets the field back to Nothing.
    ''' </summary>
    Public Property DbDcSrc() As BrariTro.BrariTroCls
        Get
            Return Me._DbDcSrc
        End Get
        Set(ByVal value As BrariTro.BrariTroCls)
            Me._DbDcSrc = value
        End Set
    End Property
    ''' <summary>
    ''' Assign before DbDcDstInit or DbDcDstInitWithoutSrc. Dispose sets the field back to Nothing.
    ''' </summary>
    Public Property DbDcDst() As BrariTro.BrariTroCls
        Get
            Return Me._DbDcDst
        End Get
        Set(ByVal value As BrariTro.BrariTroCls)
            Me._DbDcDst = value
        End Set
    End Property
    ''' <summary>
    ''' This is the target folder for ExportFilesToDir and ExportToZip, and the base for new
    ''' destination machine directories in ExportToDb, ImportFromZip and ImportFiles.
    ''' </summary>
    Public Property strDstDir() As String
        Get
            Return Me._strDstDir
        End Get
        Set(ByVal value As String)
            Me._strDstDir = value
        End Set
    End Property
    ''' <summary>
    ''' Only ExportFilesToDir reads this, and it takes the Length, so it must be set before that
    ''' call, at least to an empty string. An empty value is logged as missing extensions and stops
    ''' the copy.
    ''' </summary>
    Public Property strExpFileExts() As String
        Get
            Return Me._strExpFileExts
        End Get
        Set(ByVal value As String)
            Me._strExpFileExts = value
        End Set
    End Property
    ''' <summary>
    ''' This is read only in DbDcSrcInit. Changing it afterwards does not create or remove the
    ''' nesting commands.
    ''' </summary>
    Public Property bolNstRelDel() As Boolean
        Get
            Return Me._bolNstRelDel
        End Get
        Set(ByVal value As Boolean)
            Me._bolNstRelDel = value
        End Set
    End Property
    Public Property intExpMode() As enumExpMode
        Get
            Return Me._intExpMode
        End Get
        Set(ByVal value As enumExpMode)
            Me._intExpMode = value
        End Set
    End Property
    Public Property intExpDirMode() As enumExpDirMode
        Get
            Return Me._intExpDirMode
        End Get
        Set(ByVal value As enumExpDirMode)
            Me._intExpDirMode = value
        End Set
    End Property
    Public Property intExpRowModeD() As enumExpRowModeD
        Get
            Return Me._intExpRowModeD
        End Get
        Set(ByVal value As enumExpRowModeD)
            Me._intExpRowModeD = value
        End Set
    End Property
    ''' <summary>
    ''' Only the Add bit of this value is read, by the machine insert step of ExportToDb,
    ''' ImportFromZip and ImportFiles.
    ''' </summary>
    Public Property intExpRowModeM() As enumExpRowModeD
        Get
            Return Me._intExpRowModeM
        End Get
        Set(ByVal value As enumExpRowModeD)
            Me._intExpRowModeM = value
        End Set
    End Property
    ''' <summary>
    ''' This is set by a call that changed the source row, and reset at the start of the next export
    ''' call.
    ''' </summary>
    Public Property bolDrSrcUpd() As Boolean
        Get
            Return Me._bolDrSrcUpd
        End Get
        Set(ByVal value As Boolean)
            Me._bolDrSrcUpd = value
        End Set
    End Property
    Public Property bolDrSrcDel() As Boolean
        Get
            Return Me._bolDrSrcDel
        End Get
        Set(ByVal value As Boolean)
            Me._bolDrSrcDel = value
        End Set
    End Property
    ''' <summary>
    ''' This is set only when every source file deletion finished Done.
    ''' </summary>
    Public Property bolDrSrcFilesDel() As Boolean
        Get
            Return Me._bolDrSrcFilesDel
        End Get
        Set(ByVal value As Boolean)
            Me._bolDrSrcFilesDel = value
        End Set
    End Property
    Public Property intFileRenameMode() As enumCamFileRenameMode
        Get
            Return Me._intFileRenameMode
        End Get
        Set(ByVal value As enumCamFileRenameMode)
            Me._intFileRenameMode = value
        End Set
    End Property
    Public Property intFileRenameModeDat() As enumCamFileRenameMode
        Get
            Return Me._intFileRenameModeDat
        End Get
        Set(ByVal value As enumCamFileRenameMode)
            Me._intFileRenameModeDat = value
        End Set
    End Property
    Public Property intDatStructurMode() As enumCamDatStructurMode
        Get
            Return Me._intDatStructurMode
        End Get
        Set(ByVal value As enumCamDatStructurMode)
            Me._intDatStructurMode = value
        End Set
    End Property
    ''' <summary>
    ''' This is appended to the source DATACOMMENT after the copy modes; an empty value means no
    ''' update.
    ''' </summary>
    Public Property strSrcDataComment() As String
        Get
            Return Me._strSrcDataComment
        End Get
        Set(ByVal value As String)
            Me._strSrcDataComment = value
        End Set
    End Property
    Public Property intDirDefaultMode() As enumExpDirDefaultMode
        Get
            Return Me._intDirDefaultMode
        End Get
        Set(ByVal value As enumExpDirDefaultMode)
            Me._intDirDefaultMode = value
        End Set
    End Property
    ''' <summary>
    ''' Every setting is read once, here. Later changes to the settings do not reach an existing
    ''' instance. The second argument of each clsGlobal.StA call is that setting's default.
    ''' </summary>
    Public Sub New()
        _cancelAll = False
        _overWriteIterate = False
        _overWrite = False
        _errIterate = False
        _errIgnore = False
        ' This lists the machines this instance has inserted into the destination. It is checked
        ' without regard to case before each insert.
        _lstDstM = New List(Of String)
        _dtLog = New clsDtLog
        ' The login user falls back to the Windows user name. Together with the machine name, it
        ' identifies this session's own locks, which the lock queries leave out.
        _strUserId = clsGlobal.StA("LoginUser", Environment.UserName)
        _strWsId = Environment.MachineName
        _intDirDepth = clsGlobal.StA("DirDepth", -1)
        ' The setting is read as a number and stored as a CharacterCasing value. Normal, the
        ' default, makes the casing blocks in the export and import methods do nothing.
        _intPrimaryKeyCharacterCasing = CType(clsGlobal.StA("PrimaryKeyCharacterCasing", CharacterCasing.Normal), Integer)
        ' The setting's default of False replaces the field initializer's True, because field
        ' initializers run before this body.
        _bolDataReleased = clsGlobal.StA("DataReleased", False)
        ' NstOn turns on the nesting-link checks in ExportToDb, ExportToZip and ExportToRecycleBin
        ' whenever the export mode is not a plain copy.
        _intNstRecordDeleteMode = clsGlobal.StA("NstRecordDeleteMode", clsPGAllUsersSettings.enumNstMode.NstOff)
    End Sub
    ''' <summary>
    ''' Opens the source connection and prepares every source command. Call this before DbDcDstInit,
    ''' which limits destination insert and update columns to those found in the source schemas read
    ''' here.
    ''' </summary>
    Public Sub DbDcSrcInit()
        ' The Catch only rethrows, so any failure, such as a missing table, reaches the caller. A
        ' connection that was already opened stays assigned, and Dispose closes it later.
        Try
            _DbDcSrc.Init()
            ' Both flags are copied into fields once, here. Later changes on the BrariTroCls
            ' object are not seen by this instance.
            _bolIsTableSrc = _DbDcSrc.NcDataIsTable
            _bolIsDbReadOnlySrc = _DbDcSrc.IsDbReadOnly

            ' The connection is opened here and stays open for the life of the instance. Every
            ' source command below is created on it.
            _DbCnnSrc = _DbDcSrc.Pf.CreateConnection
            _DbCnnSrc.ConnectionString = _DbDcSrc.CnnStr
            _DbCnnSrc.Open()

            ' MACHINE is read without a forced key. Only an insert is built from it, never an
            ' update, and its columns limit the destination machine insert in DbDcDstInit.
            _DtSrcMShm = GetDataTableSchema(_DbCnnSrc, "MACHINE")
            _DtSrcDShm = GetDataTableSchema(_DbCnnSrc, "NCDATA", "FILENAME")
            ' The trailing argument names the parameter to create for the @MACHINE placeholder.
            ' Its type and size come from the schema row of that column.
            _dbCmdSrcMSel = CreateCmd(_DbDcSrc, _DbCnnSrc, _DtSrcMShm, "SELECT " & _objDs.GetStrDataColumns("MACHINE", "") & " FROM MACHINE WHERE MACHINE=@MACHINE", "MACHINE")
            _dbCmdSrcDSel = CreateCmd(_DbDcSrc, _DbCnnSrc, _DtSrcDShm, "SELECT " & _objDs.GetStrDataColumns("NCDATA", "") & " FROM NCDATA WHERE FILENAME=@FILENAME", "FILENAME")
            ' When NCDATA is not a table, records are deleted from DATA instead.
            If _bolIsTableSrc Then
                _dbCmdSrcDDel = CreateCmd(_DbDcSrc, _DbCnnSrc, _DtSrcDShm, "DELETE FROM NCDATA WHERE FILENAME=@FILENAME", "FILENAME")
            Else
                _dbCmdSrcDDel = CreateCmd(_DbDcSrc, _DbCnnSrc, _DtSrcDShm, "DELETE FROM DATA WHERE FILENAME=@FILENAME", "FILENAME")
            End If
            ' Each update passes its set column before FILENAME, which is the order of their
            ' placeholders in the text.
            _dbCmdSrcDUpdDncDate = CreateCmd(_DbDcSrc, _DbCnnSrc, _DtSrcDShm, "UPDATE NCDATA SET DNCDATE=@DNCDATE WHERE FILENAME=@FILENAME", "DNCDATE", "FILENAME")
            _dbCmdSrcDUpdDataArchive = CreateCmd(_DbDcSrc, _DbCnnSrc, _DtSrcDShm, "UPDATE NCDATA SET DATAARCHIVE=@DATAARCHIVE WHERE FILENAME=@FILENAME", "DATAARCHIVE", "FILENAME")
            _dbCmdSrcDUpdDataCommand = CreateCmd(_DbDcSrc, _DbCnnSrc, _DtSrcDShm, "UPDATE NCDATA SET DATACOMMENT=@DATACOMMENT WHERE FILENAME=@FILENAME", "DATACOMMENT", "FILENAME")

            ' The lock schemas only supply the types of FILENAME, PATH, WSID and USERID.
            _DtSrcL1Shm = GetDataTableSchema(_DbCnnSrc, "FILELOCK")
            ' Only locks held by this same workstation and user together are excluded. The current
            ' session never blocks itself, but a lock by the same user on another workstation does
            ' block.
            _dbCmdSrcL1Cnt = CreateCmd(_DbDcSrc, _DbCnnSrc, _DtSrcL1Shm, "SELECT COUNT(*) FROM FILELOCK WHERE FILENAME=@FILENAME AND Not(WSID=@WSID AND USERID=@USERID)", "FILENAME", "WSID", "USERID")
            _dbCmdSrcL1Sel = CreateCmd(_DbDcSrc, _DbCnnSrc, _DtSrcL1Shm, "SELECT WSID, USERID, DATEID FROM FILELOCK WHERE FILENAME=@FILENAME AND Not(WSID=@WSID AND USERID=@USERID)", "FILENAME", "WSID", "USERID")
            _DtSrcL2Shm = GetDataTableSchema(_DbCnnSrc, "FILELOCKTASKID")
            _dbCmdSrcL2Cnt = CreateCmd(_DbDcSrc, _DbCnnSrc, _DtSrcL2Shm, "SELECT COUNT(*) FROM FILELOCKTASKID WHERE PATH=@PATH AND Not(WSID=@WSID AND USERID=@USERID)", "PATH", "WSID", "USERID")
            _dbCmdSrcL2Sel = CreateCmd(_DbDcSrc, _DbCnnSrc, _DtSrcL2Shm, "SELECT WSID, USERID, DATEID FROM FILELOCKTASKID WHERE PATH=@PATH AND Not(WSID=@WSID AND USERID=@USERID)", "PATH", "WSID", "USERID")
            ' The nesting commands exist only when bolNstRelDel is True at this point. The export
            ' methods use them whenever NstRecordDeleteMode is NstOn, so bolNstRelDel must be set
            ' before this call.
            If _bolNstRelDel Then
                ' All three link schemas are read so that each link column parameter gets the type
                ' from its own table.
                _DtSrcNstAsmShm = GetDataTableSchema(_DbCnnSrc, "NESTASM")
                _DtSrcNstOrdShm = GetDataTableSchema(_DbCnnSrc, "NESTORD")
                _DtSrcNstPrtShm = GetDataTableSchema(_DbCnnSrc, "NESTPRGPRT")
                ' These pairs serve a record of type Machine. They search NESTASM, NESTORD and
                ' NESTPRGPRT by the columns ending in PRTFILENAME.
                _dbCmdSrcNstPrtAsmCnt = CreateCmd(_DbDcSrc, _DbCnnSrc, _DtSrcNstAsmShm, "SELECT COUNT(*) FROM NESTASM WHERE ASMPRTFILENAME=@ASMPRTFILENAME", "ASMPRTFILENAME")
                _dbCmdSrcNstPrtAsmSel = CreateCmd(_DbDcSrc, _DbCnnSrc, _DtSrcNstAsmShm, "SELECT DISTINCT ASMFILENAME FROM NESTASM WHERE ASMPRTFILENAME=@ASMPRTFILENAME", "ASMPRTFILENAME")
                _dbCmdSrcNstPrtOrdCnt = CreateCmd(_DbDcSrc, _DbCnnSrc, _DtSrcNstOrdShm, "SELECT COUNT(*) FROM NESTORD WHERE ORDPRTFILENAME=@ORDPRTFILENAME", "ORDPRTFILENAME")
                _dbCmdSrcNstPrtOrdSel = CreateCmd(_DbDcSrc, _DbCnnSrc, _DtSrcNstOrdShm, "SELECT DISTINCT ORDFILENAME FROM NESTORD WHERE ORDPRTFILENAME=@ORDPRTFILENAME", "ORDPRTFILENAME")
                _dbCmdSrcNstPrtPrgCnt = CreateCmd(_DbDcSrc, _DbCnnSrc, _DtSrcNstPrtShm, "SELECT COUNT(*) FROM NESTPRGPRT WHERE PRGPRTFILENAME=@PRGPRTFILENAME", "PRGPRTFILENAME")
                _dbCmdSrcNstPrtPrgSel = CreateCmd(_DbDcSrc, _DbCnnSrc, _DtSrcNstPrtShm, "SELECT DISTINCT PRGFILENAME FROM NESTPRGPRT WHERE PRGPRTFILENAME=@PRGPRTFILENAME", "PRGPRTFILENAME")
                ' These pairs serve Assembly records, by the ORDASMFILENAME and PRGASMFILENAME
                ' columns.
                _dbCmdSrcNstAsmOrdCnt = CreateCmd(_DbDcSrc, _DbCnnSrc, _DtSrcNstOrdShm, "SELECT COUNT(*) FROM NESTORD WHERE ORDASMFILENAME=@ORDASMFILENAME", "ORDASMFILENAME")
                _dbCmdSrcNstAsmOrdSel = CreateCmd(_DbDcSrc, _DbCnnSrc, _DtSrcNstOrdShm, "SELECT DISTINCT ORDFILENAME FROM NESTORD WHERE ORDASMFILENAME=@ORDASMFILENAME", "ORDASMFILENAME")
                _dbCmdSrcNstAsmPrgCnt = CreateCmd(_DbDcSrc, _DbCnnSrc, _DtSrcNstPrtShm, "SELECT COUNT(*) FROM NESTPRGPRT WHERE PRGASMFILENAME=@PRGASMFILENAME", "PRGASMFILENAME")
                _dbCmdSrcNstAsmPrgSel = CreateCmd(_DbDcSrc, _DbCnnSrc, _DtSrcNstPrtShm, "SELECT DISTINCT PRGFILENAME FROM NESTPRGPRT WHERE PRGASMFILENAME=@PRGASMFILENAME", "PRGASMFILENAME")
                ' This pair serves Order records, by PRGORDFILENAME.
                _dbCmdSrcNstOrdPrgCnt = CreateCmd(_DbDcSrc, _DbCnnSrc, _DtSrcNstPrtShm, "SELECT COUNT(*) FROM NESTPRGPRT WHERE PRGORDFILENAME=@PRGORDFILENAME", "PRGORDFILENAME")
                _dbCmdSrcNstOrdPrgSel = CreateCmd(_DbDcSrc, _DbCnnSrc, _DtSrcNstPrtShm, "SELECT DISTINCT PRGFILENAME FROM NESTPRGPRT WHERE PRGORDFILENAME=@PRGORDFILENAME", "PRGORDFILENAME")
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Prepares destination commands for copying between two databases. Insert and update carry
    ''' only columns that both databases have, which requires DbDcSrcInit to have run first.
    ''' </summary>
    Public Sub DbDcDstInit()
        ' As in DbDcSrcInit, the Catch only rethrows.
        Try
            _DbDcDst.Init()
            _bolIsTableDst = _DbDcDst.NcDataIsTable

            _DbCnnDst = _DbDcDst.Pf.CreateConnection
            _DbCnnDst.ConnectionString = _DbDcDst.CnnStr
            ' Opened once and kept open until Dispose.
            _DbCnnDst.Open()

            _DtDstMShm = GetDataTableSchema(_DbCnnDst, "MACHINE")
            _DtDstDShm = GetDataTableSchema(_DbCnnDst, "NCDATA", "FILENAME")
            ' The count decides whether a missing machine may be inserted. The Sel command below
            ' reads the stored machine back after the record is written.
            _dbCmdDstMCnt = CreateCmd(_DbDcDst, _DbCnnDst, _DtDstMShm, "SELECT COUNT(*) FROM MACHINE WHERE MACHINE=@MACHINE", "MACHINE")
            ' The source MACHINE schema limits the columns. If DbDcSrcInit has not run, _DtSrcMShm
            ' is Nothing and CreateCmdInsert fails when it reads that schema's rows.
            _dbCmdDstMIns = CreateCmdInsert(_DbDcDst, _DbCnnDst, _DtDstMShm, _DtSrcMShm, "MACHINE")
            _dbCmdMDstSel = CreateCmd(_DbDcDst, _DbCnnDst, _DtDstMShm, "SELECT " & _objDs.GetStrDataColumns("MACHINE", "") & " FROM MACHINE WHERE MACHINE=@MACHINE", "MACHINE")
            ' Its result chooses between insert, update and skip for a record.
            _dbCmdDstDCnt = CreateCmd(_DbDcDst, _DbCnnDst, _DtDstDShm, "SELECT COUNT(*) FROM NCDATA WHERE FILENAME=@FILENAME", "FILENAME")
            ' Insert and update keep only the columns that the source NCDATA schema also has. The
            ' update matches on FILENAME, which GetDataTableSchema marks as key.
            _dbCmdDstDIns = CreateCmdInsert(_DbDcDst, _DbCnnDst, _DtDstDShm, _DtSrcDShm, "NCDATA")
            _dbCmdDstDUpd = CreateCmdUpdate(_DbDcDst, _DbCnnDst, _DtDstDShm, _DtSrcDShm, "NCDATA")
            ' Reads the written destination row back so that file targets use the stored values.
            _dbCmdDstDSel = CreateCmd(_DbDcDst, _DbCnnDst, _DtDstDShm, "SELECT " & _objDs.GetStrDataColumns("NCDATA", "") & " FROM NCDATA WHERE FILENAME=@FILENAME", "FILENAME")
        Catch ex As Exception
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' Prepares destination commands with no source database. The destination schema stands in for
    ''' the source one, so insert and update use every destination column and the incoming rows must
    ''' hold all of them.
    ''' </summary>
    Public Sub DbDcDstInitWithoutSrc()
        Try
            _DbDcDst.Init()
            _bolIsTableDst = _DbDcDst.NcDataIsTable

            ' The source fields stay unset here, so this setup fits ImportFromZip, which reads no
            ' source database. ImportFiles still reads the machine with _dbCmdSrcMSel and so needs
            ' DbDcSrcInit as well.
            _DbCnnDst = _DbDcDst.Pf.CreateConnection
            _DbCnnDst.ConnectionString = _DbDcDst.CnnStr
            _DbCnnDst.Open()

            _DtDstMShm = GetDataTableSchema(_DbCnnDst, "MACHINE")
            _DtDstDShm = GetDataTableSchema(_DbCnnDst, "NCDATA", "FILENAME")
            _dbCmdDstMCnt = CreateCmd(_DbDcDst, _DbCnnDst, _DtDstMShm, "SELECT COUNT(*) FROM MACHINE WHERE MACHINE=@MACHINE", "MACHINE")
            ' Passing the destination schema twice lets every destination column through the
            ' filter. A destination NCDATA with 30 columns, for example, gives an insert with 30
            ' parameters, and the incoming row must then hold all 30.
            _dbCmdDstMIns = CreateCmdInsert(_DbDcDst, _DbCnnDst, _DtDstMShm, _DtDstMShm, "MACHINE")
            _dbCmdMDstSel = CreateCmd(_DbDcDst, _DbCnnDst, _DtDstMShm, "SELECT " & _objDs.GetStrDataColumns("MACHINE", "") & " FROM MACHINE WHERE MACHINE=@MACHINE", "MACHINE")
            _dbCmdDstDCnt = CreateCmd(_DbDcDst, _DbCnnDst, _DtDstDShm, "SELECT COUNT(*) FROM NCDATA WHERE FILENAME=@FILENAME", "FILENAME")
            _dbCmdDstDIns = CreateCmdInsert(_DbDcDst, _DbCnnDst, _DtDstDShm, _DtDstDShm, "NCDATA")
            _dbCmdDstDUpd = CreateCmdUpdate(_DbDcDst, _DbCnnDst, _DtDstDShm, _DtDstDShm, "NCDATA")
            _dbCmdDstDSel = CreateCmd(_DbDcDst, _DbCnnDst, _DtDstDShm, "SELECT " & _objDs.GetStrDataColumns("NCDATA", "") & " FROM NCDATA WHERE FILENAME=@FILENAME", "FILENAME")
        Catch ex As Exception
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' Returns one row per selected column of strTable, as the provider reports it, with fields
    ''' such as ColumnName, DataType, ColumnSize and IsKey. ColumnName is the primary key, and no
    ''' table rows are read.
    ''' </summary>
    Private Function GetDataTableSchema(ByRef dbCnn As System.Data.Common.DbConnection, _
                                        ByVal strTable As String) As DataTable
        Dim dbCmd As System.Data.Common.DbCommand = dbCnn.CreateCommand
        ' Only the columns from GetStrDataColumns are selected, so the schema describes exactly
        ' the columns that the SELECT commands read.
        dbCmd.CommandText = String.Format("SELECT " & _objDs.GetStrDataColumns(strTable, "") & " FROM {0}", strTable)
        ' SchemaOnly returns column metadata without reading any rows. KeyInfo adds key details
        ' and may add hidden key columns that were not in the select list.
        Dim dbDr As System.Data.Common.DbDataReader = dbCmd.ExecuteReader(CommandBehavior.KeyInfo Or CommandBehavior.SchemaOnly)
        Dim dt As DataTable = dbDr.GetSchemaTable()
        ' Closing the reader frees the shared connection for the next command. The schema table
        ' stays usable after Close.
        dbDr.Close()

        ' Hidden columns are removed so that commands built from this schema use only the columns
        ' that were selected.
        If dt.Columns.Contains("IsHidden") Then
            For Each row As DataRow In dt.Rows
                If row("IsHidden") = True Then
                    row.Delete()
                End If
            Next
        End If
        ' AcceptChanges commits the deletions, so the removed rows are gone before the primary key
        ' is set.
        dt.AcceptChanges()
        ' The key on ColumnName lets Rows.Find look up a column's metadata by its name, which
        ' CreateCmd, CreateCmdInsert and CreateCmdUpdate rely on.
        dt.PrimaryKey = New DataColumn() {dt.Columns("ColumnName")}
        Return dt
    End Function

    ''' <summary>
    ''' Returns the same schema, with FILENAME also flagged as key for the update command.
    ''' </summary>
    Private Function GetDataTableSchema(ByRef dbCnn As System.Data.Common.DbConnection, _
                                        ByVal strTable As String, ByVal strPrimaryKey As String) As DataTable
        Dim dt As DataTable = GetDataTableSchema(dbCnn, strTable)
        dt.PrimaryKey = New DataColumn() {dt.Columns("ColumnName")}
        ' IsKey is made writable so FILENAME can be marked as key here. CreateCmdUpdate builds its
        ' WHERE clause from the rows flagged IsKey.
        dt.Columns("IsKey").ReadOnly = False
        ' FILENAME is marked as key whatever the provider reported, so NCDATA updates match on
        ' FILENAME.
        Dim foundRow As DataRow = dt.Rows.Find("FILENAME")
        ' Only NCDATA is passed to this overload. A table without a FILENAME column would get no
        ' key flag here.
        If foundRow IsNot Nothing Then
            foundRow("IsKey") = True
        End If
        Return dt
    End Function

    ''' <summary>
    ''' Builds a command on dbCnn with the text strSql and one typed parameter per name in aryPara.
    ''' dbDc is read only for its Pf member, which goes to CreateParameter.
    ''' </summary>
    Private Function CreateCmd(ByRef dbDc As BrariTro.BrariTroCls, _
                               ByRef dbCnn As System.Data.Common.DbConnection, _
                               ByRef dtSchema As DataTable, _
                               ByVal strSql As String, _
                               ByVal ParamArray aryPara() As String) As System.Data.Common.DbCommand
        Dim dbCmd As System.Data.Common.DbCommand = dbCnn.CreateCommand()
        ' Parameters are added in the order of aryPara. Every call in this class lists the names
        ' in the order their placeholders appear, which keeps them aligned if the provider binds
        ' by position.
        For Each para As String In aryPara
            Dim row As DataRow = dtSchema.Rows.Find(para)
            ' A parameter is created only for a name found in the schema. A placeholder whose name
            ' is not a column of dtSchema gets no parameter, so every name passed here must be a
            ' column of that table.
            If row IsNot Nothing Then
                ' SetCmdParaValue and SetCmdParaValues later find parameters by SourceColumn, so
                ' the column name passed here is the key they rely on.
                dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbDc.Pf, row("ColumnName"), row("DataType").ToString, row("ColumnSize")))
            End If
        Next
        dbCmd.CommandText = strSql
        ' CommandFix runs after the text and all parameters are in place, so it sees the finished
        ' command.
        clsDbPf.CommandFix(dbCmd)
        Return dbCmd
    End Function
    ''' <summary>
    ''' Builds INSERT INTO strTable with one placeholder and one parameter per column that both
    ''' schemas contain, in destination column order.
    ''' </summary>
    Private Function CreateCmdInsert(ByRef dbDc As BrariTro.BrariTroCls, _
                                     ByRef dbCnn As System.Data.Common.DbConnection, _
                                     ByRef dtSchema As DataTable, _
                                     ByRef dtSchemaSrc As DataTable, _
                                     ByVal strTable As String) As System.Data.Common.DbCommand
        Dim dbCmd As System.Data.Common.DbCommand = dbCnn.CreateCommand()
        Dim lstColumns As New List(Of String)
        Dim lstValues As New List(Of String)
        For Each row As DataRow In dtSchema.Rows
            ' Only columns present in both schemas are inserted. Destination-only columns get
            ' their database defaults and source-only columns are dropped. With destination
            ' columns A, B, C and source columns A, C, the text is "INSERT INTO T (A, C) VALUES
            ' (@A, @C)".
            If dtSchemaSrc.Rows.Find(row("ColumnName")) IsNot Nothing Then
                lstColumns.Add(row("ColumnName"))
                lstValues.Add("@" & row("ColumnName"))
                dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbDc.Pf, row("ColumnName"), row("DataType").ToString, row("ColumnSize")))
            End If
        Next
        ' If the two schemas share no column, both lists are empty and the text ends in empty
        ' parentheses.
        dbCmd.CommandText = String.Format("INSERT INTO {0} ({1}) VALUES ({2})", strTable, Join(lstColumns.ToArray, ", "), Join(lstValues.ToArray, ", "))
        clsDbPf.CommandFix(dbCmd)
        Return dbCmd
    End Function
    ''' <summary>
    ''' Builds UPDATE strTable over the columns both schemas share, matching on the shared columns
    ''' flagged IsKey.
    ''' </summary>
    Private Function CreateCmdUpdate(ByRef dbDc As BrariTro.BrariTroCls, _
                                     ByRef dbCnn As System.Data.Common.DbConnection, _
                                     ByRef dtSchema As DataTable, _
                                     ByRef dtSchemaSrc As DataTable, _
                                     ByVal strTable As String) As System.Data.Common.DbCommand
        Dim dbCmd As System.Data.Common.DbCommand = dbCnn.CreateCommand()
        Dim lstColumns As New List(Of String)
        Dim lstValues As New List(Of String)
        ' Non-key columns form the SET list and key columns the WHERE clause. Parameters are added
        ' in that same order, which keeps them aligned with the placeholders if the provider binds
        ' by position. For NCDATA with key FILENAME and columns MACHINE and DNCDATE, the text is
        ' "UPDATE NCDATA SET MACHINE=@MACHINE, DNCDATE=@DNCDATE WHERE FILENAME=@FILENAME".
        For Each row As DataRow In dtSchema.Rows
            If dtSchemaSrc.Rows.Find(row("ColumnName")) IsNot Nothing Then
                If Not CBool(row("IsKey")) Then
                    lstColumns.Add(String.Format("{0}=@{0}", row("ColumnName")))
                    dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbDc.Pf, row("ColumnName"), row("DataType").ToString, row("ColumnSize")))
                End If
            End If
        Next
        ' A key column found only in the destination schema is left out of the WHERE clause, just
        ' as other destination-only columns are left out of SET.
        For Each row As DataRow In dtSchema.Rows
            If dtSchemaSrc.Rows.Find(row("ColumnName")) IsNot Nothing Then
                If row("IsKey") Then
                    lstValues.Add(String.Format("{0}=@{0}", row("ColumnName")))
                    dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbDc.Pf, row("ColumnName"), row("DataType").ToString, row("ColumnSize")))
                End If
            End If
        Next
        ' With no shared key column the WHERE part is empty. Both NCDATA schemas have FILENAME
        ' forced as key, so the NCDATA update matches on it.
        dbCmd.CommandText = String.Format("UPDATE {0} SET {1} WHERE {2}", strTable, Join(lstColumns.ToArray, ", "), Join(lstValues.ToArray, " AND "))
        clsDbPf.CommandFix(dbCmd)
        Return dbCmd
    End Function

    ''' <summary>
    ''' Every step tests for Nothing first. This lets it run after a partial init, for example when
    ''' only DbDcSrcInit ran or the nesting commands were never created.
    ''' </summary>
    Private Sub ConnectionsClose()
        Try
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

            ' The connections are closed only after every command built on them has been disposed.
            If Me._DbCnnSrc IsNot Nothing Then Me._DbCnnSrc.Close()
            If Me._DbCnnSrc IsNot Nothing Then Me._DbCnnSrc.Dispose()
            If Me._DbCnnDst IsNot Nothing Then Me._DbCnnDst.Close()
            If Me._DbCnnDst IsNot Nothing Then Me._DbCnnDst.Dispose()
            If Me._dtLog IsNot Nothing Then Me._dtLog.Dispose()
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Dispose also disposes the log table, so read HasErros, LogToKey, DtLog or the dialogs before
    ''' disposing.
    ''' </summary>
    Public Overloads Sub Dispose() Implements System.IDisposable.Dispose
        ' SuppressFinalize follows because Dispose(True) has already released the connections,
        ' commands and log.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' With disposing False, nothing is closed and only the fields are cleared.
    ''' </summary>
    Protected Overloads Overridable Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            ' Dispose managed resources.
            Try
                ' Commands and schemas are released first, then both connections are closed, then
                ' the log is disposed.
                ConnectionsClose()
            Catch ex As Exception
                Throw
            End Try
        End If

        ' Fields are cleared on both paths, so a second Dispose finds nothing left to close.
        Me._DbDcSrc = Nothing
        Me._DbCnnSrc = Nothing
        Me._DbDcDst = Nothing
        Me._DbCnnDst = Nothing
        Me._strDstDir = Nothing

        Me._dbCmdDstMCnt = Nothing
        Me._dbCmdDstMIns = Nothing
        Me._dbCmdMDstSel = Nothing
        Me._dbCmdDstDCnt = Nothing
        Me._dbCmdDstDIns = Nothing
        Me._dbCmdDstDUpd = Nothing
        Me._dbCmdDstDSel = Nothing
        Me._dbCmdSrcDDel = Nothing
        Me._dbCmdSrcMSel = Nothing
        Me._dbCmdSrcDSel = Nothing
        Me._dbCmdSrcDUpdDncDate = Nothing
        Me._dbCmdSrcDUpdDataArchive = Nothing
        Me._dbCmdSrcDUpdDataCommand = Nothing
        Me._DtSrcDShm = Nothing
        Me._DtSrcMShm = Nothing
        Me._DtDstDShm = Nothing
        Me._DtDstMShm = Nothing
        Me._lstDstM = Nothing
        Me._dtLog = Nothing

        Me._dbCmdSrcL1Cnt = Nothing
        Me._dbCmdSrcL1Sel = Nothing
        Me._dbCmdSrcL2Cnt = Nothing
        Me._dbCmdSrcL2Sel = Nothing
        Me._dbCmdSrcNstPrtAsmCnt = Nothing
        Me._dbCmdSrcNstPrtAsmSel = Nothing
        Me._dbCmdSrcNstPrtOrdCnt = Nothing
        Me._dbCmdSrcNstPrtOrdSel = Nothing
        Me._dbCmdSrcNstPrtPrgCnt = Nothing
        Me._dbCmdSrcNstPrtPrgSel = Nothing
        Me._dbCmdSrcNstAsmOrdCnt = Nothing
        Me._dbCmdSrcNstAsmOrdSel = Nothing
        Me._dbCmdSrcNstAsmPrgCnt = Nothing
        Me._dbCmdSrcNstAsmPrgSel = Nothing
        Me._dbCmdSrcNstOrdPrgCnt = Nothing
        Me._dbCmdSrcNstOrdPrgSel = Nothing

        Me._DtSrcL1Shm = Nothing
        Me._DtSrcL2Shm = Nothing
        Me._DtSrcNstAsmShm = Nothing
        Me._DtSrcNstOrdShm = Nothing
        Me._DtSrcNstPrtShm = Nothing
    End Sub
    ''' <summary>
    ''' Checks FILELOCK for a lock on the record held by a different workstation or user. A hit sets
    ''' bolErr and logs who holds the lock and since when. With no lock, bolErr keeps whatever value
    ''' it had.
    ''' </summary>
    Private Sub CheckFileLockSrc(ByVal strFilename As String, _
                                 ByRef bolErr As Boolean)
        'access1
        SetCmdParaValue(_dbCmdSrcL1Cnt, "FILENAME", strFilename)
        SetCmdParaValue(_dbCmdSrcL1Cnt, "WSID", _strWsId)
        SetCmdParaValue(_dbCmdSrcL1Cnt, "USERID", _strUserId)
        ' The count query runs first, so the reader is opened only when some other session holds a
        ' lock.
        If CInt(_dbCmdSrcL1Cnt.ExecuteScalar) > 0 Then
            SetCmdParaValue(_dbCmdSrcL1Sel, "FILENAME", strFilename)
            SetCmdParaValue(_dbCmdSrcL1Sel, "WSID", _strWsId)
            SetCmdParaValue(_dbCmdSrcL1Sel, "USERID", _strUserId)
            ' The reader is closed before the method returns, so the shared connection is free for
            ' the caller's next command.
            Dim dbDr As System.Data.Common.DbDataReader = _dbCmdSrcL1Sel.ExecuteReader
            While dbDr.Read
                ' bolErr is only ever set, never cleared here, so one flag collects the results of
                ' several checks in the caller.
                bolErr = True
                _dtLog.Add(strFilename, clsGlobal.Rm.GetString("Msg_FileLock", "Der Datensatz {0} wird bearbeitet vom Benutzer: {1} am Arbeitsplatz: {2} seit: {3}!", _
                                          strFilename, dbDr("USERID").ToString, dbDr("WSID").ToString, dbDr("DATEID").ToString))
                ' Only the first foreign lock is logged, since one is enough to block the record.
                Exit While
            End While
            dbDr.Close()
        End If
    End Sub
    ''' <summary>
    ''' This is the file-level lock check. It is keyed on the job file path rather than the record
    ''' name, but a hit is logged under the record name so it groups with the record's other
    ''' messages.
    ''' </summary>
    Private Sub CheckFileLockTaskIdSrc(ByVal strFilename As String, _
                                       ByVal strPath As String, _
                                       ByRef bolErr As Boolean)
        'access2
        SetCmdParaValue(_dbCmdSrcL2Cnt, "PATH", strPath)
        SetCmdParaValue(_dbCmdSrcL2Cnt, "WSID", _strWsId)
        SetCmdParaValue(_dbCmdSrcL2Cnt, "USERID", _strUserId)
        ' As in CheckFileLockSrc, the count runs first and only a foreign lock opens the reader,
        ' whose first row is logged.
        If CInt(_dbCmdSrcL2Cnt.ExecuteScalar) > 0 Then
            SetCmdParaValue(_dbCmdSrcL2Sel, "PATH", strPath)
            SetCmdParaValue(_dbCmdSrcL2Sel, "WSID", _strWsId)
            SetCmdParaValue(_dbCmdSrcL2Sel, "USERID", _strUserId)
            Dim dbDr As System.Data.Common.DbDataReader = _dbCmdSrcL2Sel.ExecuteReader
            While dbDr.Read
                bolErr = True
                _dtLog.Add(strFilename, clsGlobal.Rm.GetString("Msg_FileLockProcessId", "Die Datei {0} wird bearbeitet vom Benutzer: {1} am Arbeitsplatz: {2} seit: {3}!", _
                                          strPath, dbDr("USERID").ToString, dbDr("WSID").ToString, dbDr("DATEID").ToString))
                Exit While
            End While
            dbDr.Close()
        End If
    End Sub
    ''' <summary>
    ''' Copies the record's files that match strExpFileExts into strDstDir and writes no database
    ''' row. The checks after the lock checks keep running, so one call logs every problem before
    ''' the copy is refused.
    ''' </summary>
    Public Function ExportFilesToDir(ByVal strFilename As String) As Boolean
        Try
            ' This method never writes to the source database, so bolDrSrcUpd is False after it.
            ' The two delete flags are not touched.
            _bolDrSrcUpd = False
            Dim bolErr As Boolean = False
            'access_top
            SetCmdParaValue(_dbCmdSrcDSel, "Filename", strFilename)
            Dim dtSrcD As New DataTable
            dtSrcD.Load(_dbCmdSrcDSel.ExecuteReader)
            ' A missing record is logged and returns False at once, before the machine lookup.
            If dtSrcD.Rows.Count = 0 Then
                bolErr = True
                _dtLog.Add(strFilename, clsGlobal.Rm.GetString("Msg_DtRowDMissingSrc", "Datensatz '{0}' fehlt in der Quell-Datenbank!", strFilename))
            End If
            If bolErr Then Return False
            ' Only the first row is used, and its Machine value selects the machine row.
            Dim strMachine As String = dtSrcD.Rows(0)("Machine")
            'access2
            SetCmdParaValue(_dbCmdSrcMSel, "Machine", strMachine)
            Dim dtSrcM As New DataTable
            dtSrcM.Load(_dbCmdSrcMSel.ExecuteReader)
            If dtSrcM.Rows.Count = 0 Then
                bolErr = True
                _dtLog.Add(strFilename, clsGlobal.Rm.GetString("Msg_DtRowMMissingSrc", "Maschine '{0}' fehlt in der Quell-Datenbank!", strFilename))
            End If
            If bolErr Then Return False

            ' There is no early return here. A lock sets bolErr, but the following checks still
            ' run and add their own log rows.
            CheckFileLockSrc(strFilename, bolErr)

            'access3
            Dim row_D As System.Data.DataRow = dtSrcD.Rows(0)
            Dim row_M As DataRow = dtSrcM.Rows(0)

            ' CamData is built from the record and machine rows. The job file path it reports is
            ' what the task-id lock table is searched for.
            Dim obj As New CamData(clsGlobal.Country, row_D, row_M)
            Dim strFileJob As String = obj.GetFile("FullFileJob")
            CheckFileLockTaskIdSrc(strFilename, strFileJob, bolErr)

            Dim intNcDataType As enumCamDataType = obj.NcDataType

            ' An empty extension list blocks the copy. It is logged alongside any lock hits above.
            If _strExpFileExts.Length = 0 Then
                bolErr = True
                _dtLog.Add(obj.Filename, clsGlobal.Rm.GetString("Msg_ExpFileExtsMissing", "Exportdateierweiterungen fehlen!"))
            End If

            ' Directory work happens only when every earlier check passed, so no folder is created
            ' for a refused record.
            If Not bolErr Then
                If _strDstDir.Length = 0 Then
                    bolErr = True
                    _dtLog.Add(obj.Filename, clsGlobal.Rm.GetString("Msg_DirMissing", "Verzeichnis fehlt!"))
                ElseIf Not System.IO.Directory.Exists(_strDstDir) Then
                    Try
                        System.IO.Directory.CreateDirectory(_strDstDir)
                    Catch ex As Exception
                        bolErr = True
                        _dtLog.Add(obj.Filename, ex.Message.ToString)
                    End Try
                End If
            End If
            If Not bolErr Then
                ' GetdicFileLike selects the record's files by strExpFileExts.
                ' GetCamFilesCopyToDir turns that selection into the copy list for strDstDir, laid
                ' out by intDatStructurMode.
                Dim objCamFiles As New CamFiles(obj, clsGlobal.Depth, clsGlobal.FileSearchMode)
                Dim dic As Dictionary(Of String, CamFile) = objCamFiles.GetdicFileLike(_strExpFileExts)
                Dim lstCamFilesCopy As List(Of List(Of String)) = objCamFiles.GetCamFilesCopyToDir(dic, _strDstDir, _intDatStructurMode)
                Dim lstErr As New List(Of String)
                ' At this point bolErr reflects only the copy, since every earlier check passed to
                ' get here.
                Dim intRtn As enumCamIoStatus = EvteVik.EvteVik.FilesCopy(lstCamFilesCopy, _overWriteIterate, _overWrite, _errIterate, _errIgnore, lstErr)
                ' A Cancel with no error lines still returns True. Callers see the stop through
                ' CancelAll.
                bolErr = lstErr.Count <> 0
                If bolErr Then _dtLog.Add(obj.Filename, String.Join(vbCrLf, lstErr.ToArray))
                ' Cancel stops this record and, through CancelAll, the rest of the batch.
                If intRtn = enumCamIoStatus.Cancel Then _cancelAll = True
                lstCamFilesCopy = Nothing
            End If
            obj = Nothing

            Return Not bolErr
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Copies the record's NC export files into its own NC export folder, leaving out zip entries.
    ''' DNCDATE is stamped on success.
    ''' </summary>
    Public Function ExportFilesToDirNc(ByVal strFilename As String) As Boolean
        Try
            ' bolDrSrcUpd starts False and becomes True only if the DNCDATE stamp below commits.
            _bolDrSrcUpd = False
            Dim bolErr As Boolean = False
            'access_top
            SetCmdParaValue(_dbCmdSrcDSel, "Filename", strFilename)
            Dim dtSrcD As New DataTable
            dtSrcD.Load(_dbCmdSrcDSel.ExecuteReader)
            If dtSrcD.Rows.Count = 0 Then
                bolErr = True
                _dtLog.Add(strFilename, clsGlobal.Rm.GetString("Msg_DtRowDMissingSrc", "Datensatz '{0}' fehlt in der Quell-Datenbank!", strFilename))
            End If
            If bolErr Then Return False
            Dim strMachine As String = dtSrcD.Rows(0)("Machine")
            'access2
            SetCmdParaValue(_dbCmdSrcMSel, "Machine", strMachine)
            Dim dtSrcM As New DataTable
            dtSrcM.Load(_dbCmdSrcMSel.ExecuteReader)
            If dtSrcM.Rows.Count = 0 Then
                bolErr = True
                _dtLog.Add(strFilename, clsGlobal.Rm.GetString("Msg_DtRowMMissingSrc", "Maschine '{0}' fehlt in der Quell-Datenbank!", strFilename))
            End If
            If bolErr Then Return False

            ' As in ExportFilesToDir, the checks collect errors instead of returning early, so
            ' every problem is logged together.
            CheckFileLockSrc(strFilename, bolErr)

            'access3
            Dim obj As New CamData(clsGlobal.Country, dtSrcD.Rows(0), dtSrcM.Rows(0))
            Dim strFileJob As String = obj.GetFile("FullFileJob")
            CheckFileLockTaskIdSrc(strFilename, strFileJob, bolErr)

            Dim intNcDataType As enumCamDataType = obj.NcDataType
            ' The extension list comes from the record's own NcExportFileExtensions value, not
            ' from strExpFileExts.
            Dim strNcExportFileExtensions As String = obj.GetVal("NcExportFileExtensions", "")
            If strNcExportFileExtensions.Length = 0 Then
                bolErr = True
                _dtLog.Add(obj.Filename, clsGlobal.Rm.GetString("Msg_NcExpFileExtsMissing", "NC Exportdateierweiterungen fehlen!"))
            End If
            Dim intDataArchive As Integer = obj.GetVal("DataArchive", 0)
            ' Any nonzero DataArchive marks the record as archived, and archived records are not
            ' exported.
            If intDataArchive Then
                bolErr = True
                _dtLog.Add(obj.Filename, clsGlobal.Rm.GetString("Msg_DataArchive", "Datensatz ist archiviert!"))
            End If
            ' The release check applies only when the DataReleased setting is on. A Released value
            ' of 0 then blocks the export.
            If _bolDataReleased Then
                Dim intReleased As Integer = obj.GetVal("Released", 0)
                If intReleased = 0 Then
                    bolErr = True
                    _dtLog.Add(obj.Filename, clsGlobal.Rm.GetString("Msg_DataReleased", "Datensatz ist nicht freigegeben!"))
                End If
            End If
            If Not bolErr Then
                ' The target is the record's DirNcExport folder from CamData. strDstDir is not
                ' used by this method.
                If obj.DirNcExport.Length = 0 Then
                    bolErr = True
                    _dtLog.Add(obj.Filename, clsGlobal.Rm.GetString("Msg_DirMissing", "Verzeichnis fehlt!"))
                ElseIf Not System.IO.Directory.Exists(obj.DirNcExport) Then
                    Try
                        System.IO.Directory.CreateDirectory(obj.DirNcExport)
                    Catch ex As Exception
                        bolErr = True
                        _dtLog.Add(obj.Filename, ex.Message.ToString)
                    End Try
                End If
            End If
            If Not bolErr Then
                Dim objCamFiles As New CamFiles(obj, clsGlobal.Depth, clsGlobal.FileSearchMode)
                Dim dicFileLikeNotZip As Dictionary(Of String, CamFile) = objCamFiles.GetdicFileLikeNotZip(strNcExportFileExtensions)
                Dim lstCamFilesCopy As List(Of List(Of String)) = objCamFiles.GetCamFilesCopyToDir(dicFileLikeNotZip, obj.DirNcExport, _intDatStructurMode)
                Dim lstErr As New List(Of String)
                Dim intRtn As enumCamIoStatus = EvteVik.EvteVik.FilesCopy(lstCamFilesCopy, _overWriteIterate, _overWrite, _errIterate, _errIgnore, lstErr)
                bolErr = lstErr.Count <> 0
                If bolErr Then _dtLog.Add(obj.Filename, String.Join(vbCrLf, lstErr.ToArray))
                If intRtn = enumCamIoStatus.Cancel Then _cancelAll = True
                lstCamFilesCopy = Nothing
            End If
            ' DNCDATE is stamped only after a clean copy and only when the source is writable.
            ' _bolDrSrcUpd then reports that the source row changed.
            If bolErr = False And _bolIsDbReadOnlySrc = False Then
                'Update Dr.DNCDATE
                SetCmdParaValue(_dbCmdSrcDUpdDncDate, "DNCDATE", Now)
                SetCmdParaValue(_dbCmdSrcDUpdDncDate, "FILENAME", strFilename)
                ' The transaction is opened on the shared source connection and ended by Commit or
                ' Rollback before the method returns, so the next write can begin its own.
                _dbCmdSrcDUpdDncDate.Transaction = _DbCnnSrc.BeginTransaction
                Try
                    _dbCmdSrcDUpdDncDate.ExecuteNonQuery()
                    _dbCmdSrcDUpdDncDate.Transaction.Commit()
                    _bolDrSrcUpd = True
                Catch ex As Exception
                    ' After the rollback the exception is rethrown, so the method ends without a
                    ' result and bolDrSrcUpd stays False.
                    _dbCmdSrcDUpdDncDate.Transaction.Rollback()
                    Throw
                End Try
            End If
            obj = Nothing
            Return Not bolErr
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Works like ExportFilesToDirNc but is limited to the files named in lstSelFiles.
    ''' </summary>
    Public Function ExportSelFilesToDirNc(ByVal strFilename As String, ByRef lstSelFiles As List(Of String)) As Boolean
        Try
            _bolDrSrcUpd = False
            Dim bolErr As Boolean = False
            'access_top
            SetCmdParaValue(_dbCmdSrcDSel, "Filename", strFilename)
            Dim dtSrcD As New DataTable
            dtSrcD.Load(_dbCmdSrcDSel.ExecuteReader)
            If dtSrcD.Rows.Count = 0 Then
                bolErr = True
                _dtLog.Add(strFilename, clsGlobal.Rm.GetString("Msg_DtRowDMissingSrc", "Datensatz '{0}' fehlt in der Quell-Datenbank!", strFilename))
            End If
            If bolErr Then Return False
            Dim strMachine As String = dtSrcD.Rows(0)("Machine")
            'access2
            SetCmdParaValue(_dbCmdSrcMSel, "Machine", strMachine)
            Dim dtSrcM As New DataTable
            dtSrcM.Load(_dbCmdSrcMSel.ExecuteReader)
            If dtSrcM.Rows.Count = 0 Then
                bolErr = True
                _dtLog.Add(strFilename, clsGlobal.Rm.GetString("Msg_DtRowMMissingSrc", "Maschine '{0}' fehlt in der Quell-Datenbank!", strFilename))
            End If
            If bolErr Then Return False

            ' As in ExportFilesToDirNc, every check runs and logs, and the copy is refused
            ' afterwards if any check failed.
            CheckFileLockSrc(strFilename, bolErr)

            'access3
            Dim obj As New CamData(clsGlobal.Country, dtSrcD.Rows(0), dtSrcM.Rows(0))
            Dim strFileJob As String = obj.GetFile("FullFileJob")
            CheckFileLockTaskIdSrc(strFilename, strFileJob, bolErr)

            Dim intNcDataType As enumCamDataType = obj.NcDataType
            Dim strNcExportFileExtensions As String = obj.GetVal("NcExportFileExtensions", "")
            If strNcExportFileExtensions.Length = 0 Then
                bolErr = True
                _dtLog.Add(obj.Filename, clsGlobal.Rm.GetString("Msg_NcExpFileExtsMissing", "NC Exportdateierweiterungen fehlen!"))
            End If
            Dim intDataArchive As Integer = obj.GetVal("DataArchive", 0)
            If intDataArchive Then
                bolErr = True
                _dtLog.Add(obj.Filename, clsGlobal.Rm.GetString("Msg_DataArchive", "Datensatz ist archiviert!"))
            End If
            If _bolDataReleased Then
                Dim intReleased As Integer = obj.GetVal("Released", 0)
                If intReleased = 0 Then
                    bolErr = True
                    _dtLog.Add(obj.Filename, clsGlobal.Rm.GetString("Msg_DataReleased", "Datensatz ist nicht freigegeben!"))
                End If
            End If
            If Not bolErr Then
                If obj.DirNcExport.Length = 0 Then
                    bolErr = True
                    _dtLog.Add(obj.Filename, clsGlobal.Rm.GetString("Msg_DirMissing", "Verzeichnis fehlt!"))
                Else
                    Try
                        ' CreateDirectory does nothing when the folder already exists.
                        System.IO.Directory.CreateDirectory(obj.DirNcExport)
                    Catch ex As Exception
                        bolErr = True
                        _dtLog.Add(obj.Filename, ex.Message.ToString)
                    End Try
                End If
            End If
            Dim blIsSelr As Boolean = False
            If Not bolErr Then
                Dim objCamFiles As New CamFiles(obj, clsGlobal.Depth, clsGlobal.FileSearchMode)
                ' GetdicFileInList builds the selection from lstSelFiles against the record's
                ' files. Its result, not the extension filter, is what gets copied.
                Dim dicFileInList As Dictionary(Of String, CamFile) = objCamFiles.GetdicFileInList(lstSelFiles)
                Dim dicFileLikeNotZip As Dictionary(Of String, CamFile) = CamFiles.GetdicFileLikeFromDic(dicFileInList, strNcExportFileExtensions)
                ' The NC extension filter only sets blIsSelr. Every selected file is copied, and
                ' DNCDATE is stamped only if at least one of them is an NC export file.
                blIsSelr = dicFileLikeNotZip.Count <> 0
                ' The layout mode passed here is 0, so intDatStructurMode has no effect on this
                ' copy.
                Dim lstCamFilesCopy As List(Of List(Of String)) = objCamFiles.GetCamFilesCopyToDir(dicFileInList, obj.DirNcExport, 0)
                Dim lstErr As New List(Of String)
                Dim intRtn As enumCamIoStatus = EvteVik.EvteVik.FilesCopy(lstCamFilesCopy, _overWriteIterate, _overWrite, _errIterate, _errIgnore, lstErr)
                bolErr = lstErr.Count <> 0
                If bolErr Then _dtLog.Add(obj.Filename, String.Join(vbCrLf, lstErr.ToArray))
                If intRtn = enumCamIoStatus.Cancel Then _cancelAll = True
                lstCamFilesCopy = Nothing
            End If
            ' Selecting only a file outside the NC export extensions, for example, copies that
            ' file but leaves DNCDATE as it was.
            If bolErr = False And blIsSelr And _bolIsDbReadOnlySrc = False Then
                'Update Dr.DNCDATE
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
            obj = Nothing
            Return Not bolErr
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Copies one record, its machine row and its files from the source database to the
    ''' destination. Checks run in order: record, machine, record lock, file lock, nesting links.
    ''' Each failing check is logged and returns False before anything is written. Skips caused by
    ''' row mode or missing destination rows are logged and return True.
    ''' </summary>
    Public Function ExportToDb(ByVal strFilename As String) As Boolean
        Try
            ' The result flags are reset so they describe only this call.
            _bolDrSrcUpd = False
            _bolDrSrcDel = False
            _bolDrSrcFilesDel = False
            Dim bolErr As Boolean = False
            'access_top
            SetCmdParaValue(_dbCmdSrcDSel, "Filename", strFilename)
            Dim dtSrcD As New DataTable
            dtSrcD.Load(_dbCmdSrcDSel.ExecuteReader)
            If dtSrcD.Rows.Count = 0 Then
                bolErr = True
                _dtLog.Add(strFilename, clsGlobal.Rm.GetString("Msg_DtRowDMissingSrc", "Datensatz '{0}' fehlt in der Quell-Datenbank!", strFilename))
            End If
            If bolErr Then Return False
            ' The record's Machine value selects the machine row. Only the first row of each table
            ' is used.
            Dim strMachine As String = dtSrcD.Rows(0)("Machine")
            'access2
            SetCmdParaValue(_dbCmdSrcMSel, "Machine", strMachine)
            Dim dtSrcM As New DataTable
            dtSrcM.Load(_dbCmdSrcMSel.ExecuteReader)
            If dtSrcM.Rows.Count = 0 Then
                bolErr = True
                _dtLog.Add(strFilename, clsGlobal.Rm.GetString("Msg_DtRowMMissingSrc", "Maschine '{0}' fehlt in der Quell-Datenbank!", strFilename))
            End If
            If bolErr Then Return False
            'access3
            CheckFileLockSrc(strFilename, bolErr)
            ' Here each failing check returns at once, unlike ExportFilesToDir, so a record lock
            ' leaves the later checks unrun and unlogged.
            If bolErr Then Return False

            'access4
            Dim objCamData As New CamData(clsGlobal.Country, dtSrcD.Rows(0), dtSrcM.Rows(0))
            ' The job file path from CamData is the key of the task-id lock check.
            Dim strFileJob As String = objCamData.GetFile("FullFileJob")
            CheckFileLockTaskIdSrc(strFilename, strFileJob, bolErr)
            If bolErr Then Return False
            'access5
            Dim intNcDataType As enumCamDataType = objCamData.NcDataType
            Dim intDataArchive As Integer = objCamData.GetVal("DataArchive", 0)
            Dim intReleased As Integer = objCamData.GetVal("Released", 0)
            ' The old comment is read now, before anything changes the source. It is the base that
            ' the append step later extends.
            Dim strDataComment As String = objCamData.GetVal("DataComment", "")
            objCamData = Nothing

            ' Nesting links matter only when the source may lose its files or its row, so a plain
            ' copy skips the check.
            If _intExpMode <> enumExpMode.DataCopyFilesCopy And _intNstRecordDeleteMode = clsPGAllUsersSettings.enumNstMode.NstOn Then
                ' A Machine record checks three link tables, an Assembly record two, and an Order
                ' record one. Any other record type has no nesting check.
                If intNcDataType = enumCamDataType.Machine Then
                    'access6
                    SetCmdParaValue(_dbCmdSrcNstPrtAsmCnt, "ASMPRTFILENAME", strFilename)
                    ' Each count runs before its reader, so a heading is logged only when links
                    ' exist.
                    If CInt(_dbCmdSrcNstPrtAsmCnt.ExecuteScalar) > 0 Then
                        _dtLog.Add(strFilename, clsGlobal.Rm.GetString("Msg_NstRelAsm", "Zusammenbau"))
                        SetCmdParaValue(_dbCmdSrcNstPrtAsmSel, "ASMPRTFILENAME", strFilename)
                        ' Each reader is closed before the next count runs, since all of them
                        ' share the source connection.
                        Dim dbDr As System.Data.Common.DbDataReader = _dbCmdSrcNstPrtAsmSel.ExecuteReader
                        While dbDr.Read
                            ' Linked records are always listed in the log, but they block only in
                            ' the two modes that move files. In any other mode that reaches here
                            ' they are notices only.
                            If _intExpMode = enumExpMode.DataCopyFilesMove Or _
                            _intExpMode = enumExpMode.DataMoveFilesMove Then
                                bolErr = True
                            End If
                            ' Each linked name is logged under its heading with a leading tab. The
                            ' log therefore reads as a heading followed by an indented list, for
                            ' example "Auftrag" and then a tab and the order's file name.
                            _dtLog.Add(strFilename, _
                                       String.Concat(vbTab, dbDr.GetString(0)))
                        End While
                        dbDr.Close()
                    End If
                    SetCmdParaValue(_dbCmdSrcNstPrtOrdCnt, "ORDPRTFILENAME", strFilename)
                    If CInt(_dbCmdSrcNstPrtOrdCnt.ExecuteScalar) > 0 Then
                        _dtLog.Add(strFilename, clsGlobal.Rm.GetString("Msg_NstRelOrd", "Auftrag"))
                        SetCmdParaValue(_dbCmdSrcNstPrtOrdSel, "ORDPRTFILENAME", strFilename)
                        Dim dbDr As System.Data.Common.DbDataReader = _dbCmdSrcNstPrtOrdSel.ExecuteReader
                        While dbDr.Read
                            If _intExpMode = enumExpMode.DataCopyFilesMove Or _
                            _intExpMode = enumExpMode.DataMoveFilesMove Then
                                bolErr = True
                            End If
                            _dtLog.Add(strFilename, _
                                       String.Concat(vbTab, dbDr.GetString(0)))
                        End While
                        dbDr.Close()
                    End If
                    SetCmdParaValue(_dbCmdSrcNstPrtPrgCnt, "PRGPRTFILENAME", strFilename)
                    If CInt(_dbCmdSrcNstPrtPrgCnt.ExecuteScalar) > 0 Then
                        _dtLog.Add(strFilename, clsGlobal.Rm.GetString("Msg_NstRelPrg", "Programm"))
                        SetCmdParaValue(_dbCmdSrcNstPrtPrgSel, "PRGPRTFILENAME", strFilename)
                        Dim dbDr As System.Data.Common.DbDataReader = _dbCmdSrcNstPrtPrgSel.ExecuteReader
                        While dbDr.Read
                            If _intExpMode = enumExpMode.DataCopyFilesMove Or _
                            _intExpMode = enumExpMode.DataMoveFilesMove Then
                                bolErr = True
                            End If
                            _dtLog.Add(strFilename, _
                                       String.Concat(vbTab, dbDr.GetString(0)))
                        End While
                        dbDr.Close()
                    End If
                ElseIf intNcDataType = enumCamDataType.Assembly Then
                    SetCmdParaValue(_dbCmdSrcNstAsmOrdCnt, "ORDASMFILENAME", strFilename)
                    If CInt(_dbCmdSrcNstAsmOrdCnt.ExecuteScalar) > 0 Then
                        _dtLog.Add(strFilename, clsGlobal.Rm.GetString("Msg_NstRelOrd", "Auftrag"))
                        SetCmdParaValue(_dbCmdSrcNstAsmOrdSel, "ORDASMFILENAME", strFilename)
                        Dim dbDr As System.Data.Common.DbDataReader = _dbCmdSrcNstAsmOrdSel.ExecuteReader
                        While dbDr.Read
                            If _intExpMode = enumExpMode.DataCopyFilesMove Or _
                            _intExpMode = enumExpMode.DataMoveFilesMove Then
                                bolErr = True
                            End If
                            _dtLog.Add(strFilename, _
                                       String.Concat(vbTab, dbDr.GetString(0)))
                        End While
                        dbDr.Close()
                    End If
                    SetCmdParaValue(_dbCmdSrcNstAsmPrgCnt, "PRGASMFILENAME", strFilename)
                    If CInt(_dbCmdSrcNstAsmPrgCnt.ExecuteScalar) > 0 Then
                        _dtLog.Add(strFilename, clsGlobal.Rm.GetString("Msg_NstRelPrg", "Programm"))
                        SetCmdParaValue(_dbCmdSrcNstAsmPrgSel, "PRGASMFILENAME", strFilename)
                        Dim dbDr As System.Data.Common.DbDataReader = _dbCmdSrcNstAsmPrgSel.ExecuteReader
                        While dbDr.Read
                            If _intExpMode = enumExpMode.DataCopyFilesMove Or _
                            _intExpMode = enumExpMode.DataMoveFilesMove Then
                                bolErr = True
                            End If
                            _dtLog.Add(strFilename, _
                                       String.Concat(vbTab, dbDr.GetString(0)))
                        End While
                        dbDr.Close()
                    End If
                ElseIf intNcDataType = enumCamDataType.Order Then
                    SetCmdParaValue(_dbCmdSrcNstOrdPrgCnt, "PRGORDFILENAME", strFilename)
                    If CInt(_dbCmdSrcNstOrdPrgCnt.ExecuteScalar) > 0 Then
                        _dtLog.Add(strFilename, clsGlobal.Rm.GetString("Msg_NstRelPrg", "Programm"))
                        SetCmdParaValue(_dbCmdSrcNstOrdPrgSel, "PRGORDFILENAME", strFilename)
                        Dim dbDr As System.Data.Common.DbDataReader = _dbCmdSrcNstOrdPrgSel.ExecuteReader
                        While dbDr.Read
                            If _intExpMode = enumExpMode.DataCopyFilesMove Or _
                            _intExpMode = enumExpMode.DataMoveFilesMove Then
                                bolErr = True
                            End If
                            _dtLog.Add(strFilename, _
                                       String.Concat(vbTab, dbDr.GetString(0)))
                        End While
                        dbDr.Close()
                    End If
                End If
            End If
            ' This return comes after all the tables are read, so every blocking link is already
            ' in the log when the record is refused.
            If bolErr Then Return False

            ' Keys are re-cased in memory after the source reads. The destination receives the
            ' cased MACHINE, FILENAME and PROGRAMNUMBER, and all destination lookups below use the
            ' same cased form.
            Dim strFilenameSrc As String = strFilename
            If _intPrimaryKeyCharacterCasing = CharacterCasing.Lower Then
                strMachine = strMachine.ToLower
                strFilename = strFilename.ToLower
                dtSrcM.Rows(0)("MACHINE") = dtSrcM.Rows(0)("MACHINE").ToString.ToLower
                dtSrcD.Rows(0)("MACHINE") = dtSrcD.Rows(0)("MACHINE").ToString.ToLower
                dtSrcD.Rows(0)("FILENAME") = dtSrcD.Rows(0)("FILENAME").ToString.ToLower
                ' A NULL PROGRAMNUMBER becomes an empty string here, because ToString on DBNull
                ' gives one. If its destination parameter is a string, SetCmdParaValues turns it
                ' back into NULL.
                dtSrcD.Rows(0)("PROGRAMNUMBER") = dtSrcD.Rows(0)("PROGRAMNUMBER").ToString.ToLower
            ElseIf _intPrimaryKeyCharacterCasing = CharacterCasing.Upper Then
                strMachine = strMachine.ToUpper
                strFilename = strFilename.ToUpper
                dtSrcM.Rows(0)("MACHINE") = dtSrcM.Rows(0)("MACHINE").ToString.ToUpper
                dtSrcD.Rows(0)("MACHINE") = dtSrcD.Rows(0)("MACHINE").ToString.ToUpper
                dtSrcD.Rows(0)("FILENAME") = dtSrcD.Rows(0)("FILENAME").ToString.ToUpper
                dtSrcD.Rows(0)("PROGRAMNUMBER") = dtSrcD.Rows(0)("PROGRAMNUMBER").ToString.ToUpper
            End If

            'dst3
            SetCmdParaValue(_dbCmdDstDCnt, "Filename", strFilename)
            ' A count of 2 or more matches neither skip rule and is then handled like an existing
            ' record.
            Dim intAnzD As Integer = CInt(_dbCmdDstDCnt.ExecuteScalar)
            ' With row mode Add only, an existing record is left alone. The skip is logged and
            ' counts as success.
            If intAnzD = 1 And _intExpRowModeD = enumExpRowModeD.Add Then
                _dtLog.Add(strFilename, clsGlobal.Rm.GetString("Msg_ExportToDbFilenameIsIgnore", "Dateiname: '{0}' wird ignoriert!", strFilename))
                Return True
            End If
            ' With row mode Update only, a missing record is skipped the same way.
            If intAnzD = 0 And _intExpRowModeD = enumExpRowModeD.Update Then
                _dtLog.Add(strFilename, clsGlobal.Rm.GetString("Msg_ExportToDbFilenameIsMissing", "Dateiname: '{0}' fehlt!", strFilename))
                Return True
            End If

            ' The $(Machine) or $(Filename) tokens are stored as text in a new machine row and are
            ' not expanded here.
            Dim strDirJobNc(2) As String
            If _intDirDefaultMode = enumExpDirDefaultMode.DirDefM Then
                strDirJobNc(0) = EvteVik.EvteVik.PathCombine(_strDstDir, "$(Machine)\Job")
                strDirJobNc(1) = EvteVik.EvteVik.PathCombine(_strDstDir, "$(Machine)\Nc")
                strDirJobNc(2) = EvteVik.EvteVik.PathCombine(_strDstDir, "$(Machine)\Opt")
            Else
                strDirJobNc(0) = EvteVik.EvteVik.PathCombine(_strDstDir, "$(Filename)\Job")
                strDirJobNc(1) = EvteVik.EvteVik.PathCombine(_strDstDir, "$(Filename)\Nc")
                strDirJobNc(2) = EvteVik.EvteVik.PathCombine(_strDstDir, "$(Filename)\Opt")
            End If
            'dst1
            SetCmdParaValue(_dbCmdDstMCnt, "Machine", strMachine)
            ' The lookup uses the cased machine name, the same form the insert writes.
            Dim intAnzM As Integer = CInt(_dbCmdDstMCnt.ExecuteScalar)
            ' The machine is inserted only if the destination lacks it, the machine row mode
            ' includes Add, and this instance has not already inserted it. Row modes are tested as
            ' bit flags.
            If intAnzM = 0 And ((_intExpRowModeM And enumExpRowModeD.Add) = enumExpRowModeD.Add) And _
                    Not _lstDstM.Contains(strMachine, StringComparer.CurrentCultureIgnoreCase) Then
                ' Every shared column is first taken from the source machine row. The three
                ' directory parameters are then overwritten.
                SetCmdParaValues(_dbCmdDstMIns, dtSrcM.Rows(0))
                ' The copied machine directories are replaced by the destination layout from
                ' strDirJobNc.
                SetCmdParaValue(_dbCmdDstMIns, "PepsDirectory", strDirJobNc(0))
                SetCmdParaValue(_dbCmdDstMIns, "NcDirectory", strDirJobNc(1))
                ' Each write runs in its own transaction on the shared connection and is committed
                ' at once, so the next BeginTransaction on that connection can start.
                SetCmdParaValue(_dbCmdDstMIns, "OptNcDirectory", strDirJobNc(2))
                _dbCmdDstMIns.Transaction = _DbCnnDst.BeginTransaction
                Try
                    ' intAnzM now holds the inserted row count, so a value of 0 below still means
                    ' the machine is missing.
                    intAnzM = _dbCmdDstMIns.ExecuteNonQuery
                    _dbCmdDstMIns.Transaction.Commit()
                    ' The machine is remembered only after the commit, so a failed insert is not
                    ' recorded as done.
                    _lstDstM.Add(strMachine)
                Catch ex As Exception
                    _dbCmdDstMIns.Transaction.Rollback()
                    Throw
                End Try
            End If
            ' Without a machine row the record cannot be placed. It is skipped, logged and counted
            ' as success.
            If intAnzM = 0 Then
                ' This also happens when the machine is missing and the machine row mode lacks the
                ' Add bit.
                _dtLog.Add(strFilename, clsGlobal.Rm.GetString("Msg_ExportToDbMachineIsMissing", "Maschine: '{0}' fehlt im Ziel-Datenbank!", strMachine))
                Return True
            End If

            'dst2
            If intAnzD = 0 And ((_intExpRowModeD And enumExpRowModeD.Add) = enumExpRowModeD.Add) Then
                ' The insert's parameters are exactly the shared columns, and all of them are in
                ' the source row, so every lookup in SetCmdParaValues finds its column.
                SetCmdParaValues(_dbCmdDstDIns, dtSrcD.Rows(0))
                ' The machine insert above and this write commit separately, so a failure here
                ' leaves a newly inserted machine in place.
                _dbCmdDstDIns.Transaction = _DbCnnDst.BeginTransaction
                Try
                    ' ExecuteNonQuery returns the number of rows written, which replaces the
                    ' earlier count.
                    intAnzD = _dbCmdDstDIns.ExecuteNonQuery
                    _dbCmdDstDIns.Transaction.Commit()
                Catch ex As Exception
                    _dbCmdDstDIns.Transaction.Rollback()
                    Throw
                End Try
            ElseIf (_intExpRowModeD And enumExpRowModeD.Update) = enumExpRowModeD.Update Then
                ' The update matches on FILENAME, using the cased name from the row.
                SetCmdParaValues(_dbCmdDstDUpd, dtSrcD.Rows(0))
                _dbCmdDstDUpd.Transaction = _DbCnnDst.BeginTransaction
                Try
                    intAnzD = _dbCmdDstDUpd.ExecuteNonQuery
                    _dbCmdDstDUpd.Transaction.Commit()
                Catch ex As Exception
                    _dbCmdDstDUpd.Transaction.Rollback()
                    Throw
                End Try
            End If

            ' A write that touched no row is logged and counted as success, and no files are
            ' copied.
            If intAnzD = 0 Then
                _dtLog.Add(strFilename, clsGlobal.Rm.GetString("Msg_ExportToDbFilenameIsMissing", "Dateiname: '{0}' fehlt im Ziel-Datenbank!", strFilename))
                Return True
            End If
            'dst4
            SetCmdParaValue(_dbCmdDstDSel, "Filename", strFilename)
            ' The destination rows are read back, so target paths come from what the destination
            ' actually stores, including its machine directories.
            Dim dtDstD As New DataTable
            ' If the row cannot be read back, the method returns True without copying any files.
            dtDstD.Load(_dbCmdDstDSel.ExecuteReader)
            If dtDstD.Rows.Count = 0 Then
                Return True
            End If

            'dst5
            SetCmdParaValue(_dbCmdMDstSel, "Machine", strMachine)
            ' Read back with the cased machine name, as stored by the insert or already present.
            Dim dtDstM As New DataTable
            dtDstM.Load(_dbCmdMDstSel.ExecuteReader)
            If dtDstM.Rows.Count = 0 Then
                Return True
            End If

            If _bolFileCopyJob Or _bolFileCopyNc Then
                ' camDataSrc describes where the files are now, and camDataDst, built below from
                ' the read-back rows, where the destination rows say they belong.
                Dim camDataSrc As New CamData(clsGlobal.Country, dtSrcD.Rows(0), dtSrcM.Rows(0))
                ' For a record with a reference electrode, file handling is skipped and only the
                ' rows are copied.
                If Not camDataSrc.HasRefElectrode Then
                    Dim camFilesSrc As New CamFiles(camDataSrc, clsGlobal.Depth, clsGlobal.FileSearchMode)
                    Dim camDataDst As New CamData(clsGlobal.Country, dtDstD.Rows(0), dtDstM.Rows(0))
                    ' GetCamFilesCopy builds the copy entries from the source files to the places
                    ' camDataDst describes, and FilesCopy works through them.
                    Dim lstCamFilesCopy As List(Of List(Of String)) = camFilesSrc.GetCamFilesCopy(camDataDst, True, True, _intFileRenameMode, _intFileRenameModeDat, _intDatStructurMode)
                    Dim lstErr As New List(Of String)
                    Dim intRtn As EvteVik.enumCamIoStatus = EvteVik.EvteVik.FilesCopy(lstCamFilesCopy, _overWriteIterate, _overWrite, _errIterate, _errIgnore, lstErr)
                    bolErr = lstErr.Count <> 0
                    If bolErr Then _dtLog.Add(camDataSrc.Filename, String.Join(vbCrLf, lstErr.ToArray))
                    ' A Cancel only sets CancelAll here. The delete branch is skipped, and the
                    ' return follows further down.
                    If intRtn = enumCamIoStatus.Cancel Then
                        _cancelAll = True
                    ElseIf intRtn = enumCamIoStatus.Done Then
                        ' Source files are deleted only after a copy that ended Done, and only in
                        ' the two move modes.
                        If _intExpMode = enumExpMode.DataCopyFilesMove Or _intExpMode = enumExpMode.DataMoveFilesMove Then
                            ' Zip entries are left out, so only plain files are deleted.
                            Dim lstFile As List(Of String) = camFilesSrc.GetLstFileWithoutZipEntries
                            Dim lstErrDel As New List(Of String)
                            Dim intDel As enumCamIoStatus
                            intDel = EvteVik.EvteVik.FilesDelete(lstFile, False, False, False, lstErrDel)
                            bolErr = lstErrDel.Count <> 0
                            If bolErr Then _dtLog.Add(camDataSrc.Filename, String.Join(vbCrLf, lstErrDel.ToArray))
                            If intDel = enumCamIoStatus.Cancel Then
                                _cancelAll = True
                            ElseIf intDel = enumCamIoStatus.Done Then
                                _bolDrSrcFilesDel = True
                                ' Directories are removed only after every file deletion finished
                                ' Done.
                                EvteVik.EvteVik.DirectoriesDelete(camFilesSrc.lstDirDel)
                            End If
                        End If
                    End If
                    ' After a cancel the method returns before any change to the source database,
                    ' so the source row stays as it was.
                    If _cancelAll Then Return True
                    camFilesSrc = Nothing
                    camDataSrc = Nothing
                    camDataDst = Nothing
                    lstCamFilesCopy = Nothing
                End If
            End If

            ' Source changes happen only after the rows and files went through without error.
            If bolErr = False Then
                ' Copy-and-move keeps the source row but flags it as archived, and
                ' ExportFilesToDirNc then refuses it.
                If _intExpMode = enumExpMode.DataCopyFilesMove Then
                    If bolErr = False Then
                        'Update Dr.DataArchive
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

                If (_intExpMode = enumExpMode.DataCopyFilesCopy Or _intExpMode = enumExpMode.DataCopyFilesMove) And _
                        Not String.IsNullOrEmpty(_strSrcDataComment) Then
                    'Update Dr.DataComment
                    If bolErr = False Then
                        ' The new text is appended on its own line. An existing "A" with
                        ' strSrcDataComment "B" becomes "A", a CRLF, then "B".
                        If strDataComment.Length = 0 Then
                            strDataComment = _strSrcDataComment
                        Else
                            strDataComment = String.Concat(strDataComment, vbCrLf, _strSrcDataComment)
                        End If
                        ' The whole combined text is written back, not just the appended part.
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

                ' Move-and-move removes the source record through clsNst.NstPrgDelete. This
                ' happens only after rows and files were handled without error.
                If Not bolErr AndAlso _intExpMode = enumExpMode.DataMoveFilesMove Then
                    ' NstPrgDelete receives Pf and the connection string rather than _DbCnnSrc,
                    ' together with the record name as it was passed.
                    clsNst.NstPrgDelete(_DbDcSrc.Pf, _DbDcSrc.CnnStr, strFilenameSrc, intNcDataType)
                    _bolDrSrcDel = True
                End If
            End If

            Return Not bolErr
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Deletes a source record in its own transaction. Unlike the export methods, a failure is
    ''' logged and returns False rather than being thrown.
    ''' </summary>
    Public Function ImportFromDbDeleteDr(ByVal strFilename As String) As Boolean
        Try
            ' The delete goes to NCDATA or DATA, as chosen in DbDcSrcInit.
            SetCmdParaValue(_dbCmdSrcDDel, "FILENAME", strFilename)
            _dbCmdSrcDDel.Transaction = _DbCnnSrc.BeginTransaction
            Try
                _dbCmdSrcDDel.ExecuteNonQuery()
                _dbCmdSrcDDel.Transaction.Commit()
                ' The affected row count is not read, so a record that was already gone also
                ' returns True.
                Return True
            Catch ex As Exception
                _dbCmdSrcDDel.Transaction.Rollback()
                Throw
            End Try
        Catch ex As Exception
            ' A failed delete and a failed transaction start both end here, with the exception
            ' text logged under the record name.
            _dtLog.Add(strFilename, ex.Message.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Writes one record, its machine row and its files into "&lt;filename&gt;_&lt;suffix&gt;.zip"
    ''' in strDstDir, with the rows as the entry NcData.xml. For example, record P100 with suffix A
    ''' gives P100_A.zip.
    ''' </summary>
    Public Function ExportToZip(ByVal strFilename As String, _
                                ByVal strZipSuffix As String) As Boolean
        Try
            _bolDrSrcUpd = False
            _bolDrSrcDel = False
            _bolDrSrcFilesDel = False
            Dim bolErr As Boolean = False
            ' strDstDir is created first, and a failure ends the call before any record is read.
            If Not System.IO.Directory.Exists(_strDstDir) Then
                Try
                    System.IO.Directory.CreateDirectory(_strDstDir)
                Catch ex As Exception
                    bolErr = True
                    _dtLog.Add(strFilename, ex.Message.ToString)
                End Try
            End If
            If bolErr Then Return False
            'access_top
            SetCmdParaValue(_dbCmdSrcDSel, "Filename", strFilename)
            Dim dtSrcD As New DataTable
            dtSrcD.Load(_dbCmdSrcDSel.ExecuteReader)
            If dtSrcD.Rows.Count = 0 Then
                bolErr = True
                _dtLog.Add(strFilename, clsGlobal.Rm.GetString("Msg_DtRowDMissingSrc", "Datensatz '{0}' fehlt in der Quell-Datenbank!", strFilename))
            End If
            If bolErr Then Return False
            Dim strMachine As String = dtSrcD.Rows(0)("Machine")
            'access2
            SetCmdParaValue(_dbCmdSrcMSel, "Machine", strMachine)
            Dim dtSrcM As New DataTable
            dtSrcM.Load(_dbCmdSrcMSel.ExecuteReader)
            If dtSrcM.Rows.Count = 0 Then
                bolErr = True
                _dtLog.Add(strFilename, clsGlobal.Rm.GetString("Msg_DtRowMMissingSrc", "Maschine '{0}' fehlt in der Quell-Datenbank!", strFilename))
            End If
            If bolErr Then Return False
            'access3
            CheckFileLockSrc(strFilename, bolErr)
            If bolErr Then Return False

            'access4
            Dim objCamData As New CamData(clsGlobal.Country, dtSrcD.Rows(0), dtSrcM.Rows(0))
            Dim strFileJob As String = objCamData.GetFile("FullFileJob")
            CheckFileLockTaskIdSrc(strFilename, strFileJob, bolErr)
            If bolErr Then Return False
            'access5
            Dim intNcDataType As enumCamDataType = objCamData.NcDataType
            Dim intDataArchive As Integer = objCamData.GetVal("DataArchive", 0)
            Dim intReleased As Integer = objCamData.GetVal("Released", 0)
            Dim strDataComment As String = objCamData.GetVal("DataComment", "")
            objCamData = Nothing

            ' This is the same nesting check as in ExportToDb, with the same rule for which modes
            ' block.
            If _intExpMode <> enumExpMode.DataCopyFilesCopy And _intNstRecordDeleteMode = clsPGAllUsersSettings.enumNstMode.NstOn Then
                If intNcDataType = enumCamDataType.Machine Then
                    'access6
                    SetCmdParaValue(_dbCmdSrcNstPrtAsmCnt, "ASMPRTFILENAME", strFilename)
                    If CInt(_dbCmdSrcNstPrtAsmCnt.ExecuteScalar) > 0 Then
                        _dtLog.Add(strFilename, clsGlobal.Rm.GetString("Msg_NstRelAsm", "Zusammenbau"))
                        SetCmdParaValue(_dbCmdSrcNstPrtAsmSel, "ASMPRTFILENAME", strFilename)
                        Dim dbDr As System.Data.Common.DbDataReader = _dbCmdSrcNstPrtAsmSel.ExecuteReader
                        While dbDr.Read
                            If _intExpMode = enumExpMode.DataCopyFilesMove Or _
                            _intExpMode = enumExpMode.DataMoveFilesMove Then
                                bolErr = True
                            End If
                            _dtLog.Add(strFilename, _
                                       String.Concat(vbTab, dbDr.GetString(0)))
                        End While
                        dbDr.Close()
                    End If
                    SetCmdParaValue(_dbCmdSrcNstPrtOrdCnt, "ORDPRTFILENAME", strFilename)
                    If CInt(_dbCmdSrcNstPrtOrdCnt.ExecuteScalar) > 0 Then
                        _dtLog.Add(strFilename, clsGlobal.Rm.GetString("Msg_NstRelOrd", "Auftrag"))
                        SetCmdParaValue(_dbCmdSrcNstPrtOrdSel, "ORDPRTFILENAME", strFilename)
                        Dim dbDr As System.Data.Common.DbDataReader = _dbCmdSrcNstPrtOrdSel.ExecuteReader
                        While dbDr.Read
                            If _intExpMode = enumExpMode.DataCopyFilesMove Or _
                            _intExpMode = enumExpMode.DataMoveFilesMove Then
                                bolErr = True
                            End If
                            _dtLog.Add(strFilename, _
                                       String.Concat(vbTab, dbDr.GetString(0)))
                        End While
                        dbDr.Close()
                    End If
                    SetCmdParaValue(_dbCmdSrcNstPrtPrgCnt, "PRGPRTFILENAME", strFilename)
                    If CInt(_dbCmdSrcNstPrtPrgCnt.ExecuteScalar) > 0 Then
                        _dtLog.Add(strFilename, clsGlobal.Rm.GetString("Msg_NstRelPrg", "Programm"))
                        SetCmdParaValue(_dbCmdSrcNstPrtPrgSel, "PRGPRTFILENAME", strFilename)
                        Dim dbDr As System.Data.Common.DbDataReader = _dbCmdSrcNstPrtPrgSel.ExecuteReader
                        While dbDr.Read
                            If _intExpMode = enumExpMode.DataCopyFilesMove Or _
                            _intExpMode = enumExpMode.DataMoveFilesMove Then
                                bolErr = True
                            End If
                            _dtLog.Add(strFilename, _
                                       String.Concat(vbTab, dbDr.GetString(0)))
                        End While
                        dbDr.Close()
                    End If
                ElseIf intNcDataType = enumCamDataType.Assembly Then
                    SetCmdParaValue(_dbCmdSrcNstAsmOrdCnt, "ORDASMFILENAME", strFilename)
                    If CInt(_dbCmdSrcNstAsmOrdCnt.ExecuteScalar) > 0 Then
                        _dtLog.Add(strFilename, clsGlobal.Rm.GetString("Msg_NstRelOrd", "Auftrag"))
                        SetCmdParaValue(_dbCmdSrcNstAsmOrdSel, "ORDASMFILENAME", strFilename)
                        Dim dbDr As System.Data.Common.DbDataReader = _dbCmdSrcNstAsmOrdSel.ExecuteReader
                        While dbDr.Read
                            If _intExpMode = enumExpMode.DataCopyFilesMove Or _
                            _intExpMode = enumExpMode.DataMoveFilesMove Then
                                bolErr = True
                            End If
                            _dtLog.Add(strFilename, _
                                       String.Concat(vbTab, dbDr.GetString(0)))
                        End While
                        dbDr.Close()
                    End If
                    SetCmdParaValue(_dbCmdSrcNstAsmPrgCnt, "PRGASMFILENAME", strFilename)
                    If CInt(_dbCmdSrcNstAsmPrgCnt.ExecuteScalar) > 0 Then
                        _dtLog.Add(strFilename, clsGlobal.Rm.GetString("Msg_NstRelPrg", "Programm"))
                        SetCmdParaValue(_dbCmdSrcNstAsmPrgSel, "PRGASMFILENAME", strFilename)
                        Dim dbDr As System.Data.Common.DbDataReader = _dbCmdSrcNstAsmPrgSel.ExecuteReader
                        While dbDr.Read
                            If _intExpMode = enumExpMode.DataCopyFilesMove Or _
                            _intExpMode = enumExpMode.DataMoveFilesMove Then
                                bolErr = True
                            End If
                            _dtLog.Add(strFilename, _
                                       String.Concat(vbTab, dbDr.GetString(0)))
                        End While
                        dbDr.Close()
                    End If
                ElseIf intNcDataType = enumCamDataType.Order Then
                    SetCmdParaValue(_dbCmdSrcNstOrdPrgCnt, "PRGORDFILENAME", strFilename)
                    If CInt(_dbCmdSrcNstOrdPrgCnt.ExecuteScalar) > 0 Then
                        _dtLog.Add(strFilename, clsGlobal.Rm.GetString("Msg_NstRelPrg", "Programm"))
                        SetCmdParaValue(_dbCmdSrcNstOrdPrgSel, "PRGORDFILENAME", strFilename)
                        Dim dbDr As System.Data.Common.DbDataReader = _dbCmdSrcNstOrdPrgSel.ExecuteReader
                        While dbDr.Read
                            If _intExpMode = enumExpMode.DataCopyFilesMove Or _
                            _intExpMode = enumExpMode.DataMoveFilesMove Then
                                bolErr = True
                            End If
                            _dtLog.Add(strFilename, _
                                       String.Concat(vbTab, dbDr.GetString(0)))
                        End While
                        dbDr.Close()
                    End If
                End If
            End If
            If bolErr Then Return False

            ' As in ExportToDb, strFilenameSrc keeps the name as passed for the source comment
            ' update and the delete.
            Dim strFilenameSrc As String = strFilename
            If _intPrimaryKeyCharacterCasing = CharacterCasing.Lower Then
                strMachine = strMachine.ToLower
                strFilename = strFilename.ToLower
                dtSrcM.Rows(0)("MACHINE") = dtSrcM.Rows(0)("MACHINE").ToString.ToLower
                dtSrcD.Rows(0)("MACHINE") = dtSrcD.Rows(0)("MACHINE").ToString.ToLower
                dtSrcD.Rows(0)("FILENAME") = dtSrcD.Rows(0)("FILENAME").ToString.ToLower
                dtSrcD.Rows(0)("PROGRAMNUMBER") = dtSrcD.Rows(0)("PROGRAMNUMBER").ToString.ToLower
            ElseIf _intPrimaryKeyCharacterCasing = CharacterCasing.Upper Then
                strMachine = strMachine.ToUpper
                strFilename = strFilename.ToUpper
                dtSrcM.Rows(0)("MACHINE") = dtSrcM.Rows(0)("MACHINE").ToString.ToUpper
                dtSrcD.Rows(0)("MACHINE") = dtSrcD.Rows(0)("MACHINE").ToString.ToUpper
                dtSrcD.Rows(0)("FILENAME") = dtSrcD.Rows(0)("FILENAME").ToString.ToUpper
                dtSrcD.Rows(0)("PROGRAMNUMBER") = dtSrcD.Rows(0)("PROGRAMNUMBER").ToString.ToUpper
            End If

            ' A fresh typed data set holds just the two rows that are written as XML.
            Dim dsXmlData As New clsDsNcData
            ' Element mapping writes every column as a child element instead of an attribute.
            For Each column As DataColumn In dsXmlData.Tables("Machine").Columns
                column.ColumnMapping = MappingType.Element
            Next
            For Each column As DataColumn In dsXmlData.Tables("NcData").Columns
                column.ColumnMapping = MappingType.Element
            Next
            ' Both rows go into the XML tables with their keys already cased, so the zip carries
            ' the destination spelling.
            dsXmlData.Tables("Machine").ImportRow(dtSrcM.Rows(0))
            dsXmlData.Tables("NcData").ImportRow(dtSrcD.Rows(0))

            Dim strDirJobNc(2) As String
            ' The machine directories are stored as the relative names Job, Nc and Opt instead of
            ' source folder paths.
            strDirJobNc(0) = "Job"
            strDirJobNc(1) = "Nc"
            strDirJobNc(2) = "Opt"
            dsXmlData.Tables("Machine").Rows(0)("PepsDirectory") = strDirJobNc(0)
            dsXmlData.Tables("Machine").Rows(0)("NcDirectory") = strDirJobNc(1)
            dsXmlData.Tables("Machine").Rows(0)("OptNcDirectory") = strDirJobNc(2)
            dsXmlData.Tables("Machine").AcceptChanges()
            dsXmlData.Tables("NcData").AcceptChanges()

            ' Before the XML is written, blank strings become NULL, out-of-range dates are moved
            ' inside the window, and a NULL DATATYPE becomes 0.
            DataSetSetDbNullAndDateTimeAndDatatype(dsXmlData)
            dsXmlData.AcceptChanges()

            ' The zip is named after the cased filename, so its name follows
            ' PrimaryKeyCharacterCasing.
            Dim strFileZip As String = EvteVik.EvteVik.PathCombine(_strDstDir, String.Format("{0}_{1}.zip", strFilename, strZipSuffix))
            Dim dtDstM As DataTable = dsXmlData.Tables("Machine")
            Dim dtDstD As DataTable = dsXmlData.Tables("NcData")

            If _bolFileCopyJob Or _bolFileCopyNc Then
                ' As in ExportToDb, the source files are located from the cased source rows.
                Dim camDataSrc As New CamData(clsGlobal.Country, dtSrcD.Rows(0), dtSrcM.Rows(0))
                If Not camDataSrc.HasRefElectrode Then
                    Dim camFilesSrc As New CamFiles(camDataSrc, clsGlobal.Depth, clsGlobal.FileSearchMode)
                    ' Target paths are built from the XML rows, whose directories are the relative
                    ' Job, Nc and Opt set above.
                    Dim camDataDst As New CamData(clsGlobal.Country, dtDstD.Rows(0), dtDstM.Rows(0))
                    Dim lstCamFilesCopy As List(Of List(Of String)) = camFilesSrc.GetCamFilesCopy(camDataDst, True, True, _
                                                                          _intFileRenameMode, _intFileRenameModeDat, _intDatStructurMode)
                    ' The XML is inserted as the first entry with no source file. ImportFromZip
                    ' looks for the name NcData.xml, so the two names must stay equal.
                    lstCamFilesCopy.Insert(0, New List(Of String)({Nothing, "NcData.xml", dsXmlData.GetXml}))
                    Dim lstErr As New List(Of String)
                    ' Compression gets no overwrite flags; only the two error flags are passed.
                    Dim intRtn As EvteVik.enumCamIoStatus = EvteVik.EvteVik.ZipCompressDs(strFileZip, lstCamFilesCopy, _errIterate, _errIgnore, lstErr)
                    bolErr = lstErr.Count <> 0
                    If bolErr Then _dtLog.Add(camDataSrc.Filename, String.Join(vbCrLf, lstErr.ToArray))
                    If intRtn = enumCamIoStatus.Cancel Then
                        _cancelAll = True
                    ElseIf intRtn = enumCamIoStatus.Done Then
                        ' After a zip that ended Done, the move modes delete the source files as
                        ' ExportToDb does.
                        If _intExpMode = enumExpMode.DataCopyFilesMove Or _intExpMode = enumExpMode.DataMoveFilesMove Then
                            Dim lstFile As List(Of String) = camFilesSrc.GetLstFileWithoutZipEntries
                            Dim lstErrDel As New List(Of String)
                            Dim intDel As enumCamIoStatus
                            intDel = EvteVik.EvteVik.FilesDelete(lstFile, False, False, False, lstErrDel)
                            bolErr = lstErrDel.Count <> 0
                            If bolErr Then _dtLog.Add(camDataSrc.Filename, String.Join(vbCrLf, lstErrDel.ToArray))
                            If intDel = enumCamIoStatus.Cancel Then
                                _cancelAll = True
                            ElseIf intDel = enumCamIoStatus.Done Then
                                _bolDrSrcFilesDel = True
                                EvteVik.EvteVik.DirectoriesDelete(camFilesSrc.lstDirDel)
                            End If
                        End If
                    End If
                    ' After a cancel, no comment update or record delete follows.
                    If _cancelAll Then Return True
                    camFilesSrc = Nothing
                    camDataSrc = Nothing
                    camDataDst = Nothing
                    lstCamFilesCopy = Nothing
                End If
            End If

            ' Unlike ExportToDb, no DATAARCHIVE update happens here in DataCopyFilesMove.
            If Not bolErr Then
                If (_intExpMode = enumExpMode.DataCopyFilesCopy Or _intExpMode = enumExpMode.DataCopyFilesMove) And _
                Not String.IsNullOrEmpty(_strSrcDataComment) Then
                    If Not bolErr Then
                        'Update Dr.DataComment
                        If strDataComment.Length = 0 Then
                            strDataComment = _strSrcDataComment
                        Else
                            strDataComment = String.Concat(strDataComment, vbCrLf, _strSrcDataComment)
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

                If Not bolErr AndAlso _intExpMode = enumExpMode.DataMoveFilesMove Then
                    clsNst.NstPrgDelete(_DbDcSrc.Pf, _DbDcSrc.CnnStr, strFilenameSrc, intNcDataType)
                    _bolDrSrcDel = True
                End If
            End If
            Return Not bolErr
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Deletes the record's files and, in move-and-move mode, the record itself. Nothing is copied
    ''' anywhere.
    ''' </summary>
    Public Function ExportToRecycleBin(ByVal strFilename As String) As Boolean
        Try
            _bolDrSrcUpd = False
            _bolDrSrcDel = False
            _bolDrSrcFilesDel = False
            Dim bolErr As Boolean = False
            'access_top
            SetCmdParaValue(_dbCmdSrcDSel, "Filename", strFilename)
            Dim dtSrcD As New DataTable
            dtSrcD.Load(_dbCmdSrcDSel.ExecuteReader)
            If dtSrcD.Rows.Count = 0 Then
                bolErr = True
                _dtLog.Add(strFilename, clsGlobal.Rm.GetString("Msg_DtRowDMissingSrc", "Datensatz '{0}' fehlt in der Quell-Datenbank!", strFilename))
            End If
            If bolErr Then Return False
            Dim strMachine As String = dtSrcD.Rows(0)("Machine")
            'access2
            SetCmdParaValue(_dbCmdSrcMSel, "Machine", strMachine)
            Dim dtSrcM As New DataTable
            dtSrcM.Load(_dbCmdSrcMSel.ExecuteReader)
            If dtSrcM.Rows.Count = 0 Then
                bolErr = True
                _dtLog.Add(strFilename, clsGlobal.Rm.GetString("Msg_DtRowMMissingSrc", "Maschine '{0}' fehlt in der Quell-Datenbank!", strFilename))
            End If
            If bolErr Then Return False
            ' As in ExportToDb, each failing check returns at once.
            CheckFileLockSrc(strFilename, bolErr)
            If bolErr Then Return False

            'access3
            Dim objCamData As New CamData(clsGlobal.Country, dtSrcD.Rows(0), dtSrcM.Rows(0))
            Dim strFileJob As String = objCamData.GetFile("FullFileJob")
            CheckFileLockTaskIdSrc(strFilename, strFileJob, bolErr)
            If bolErr Then Return False

            'access4
            Dim intNcDataType As enumCamDataType = objCamData.NcDataType
            Dim intDataArchive As Integer = objCamData.GetVal("DataArchive", 0)
            Dim intReleased As Integer = objCamData.GetVal("Released", 0)
            Dim strDataComment As String = objCamData.GetVal("DataComment", "")
            objCamData = Nothing

            ' This is the same nesting check as in ExportToDb.
            If _intExpMode <> enumExpMode.DataCopyFilesCopy And _intNstRecordDeleteMode = clsPGAllUsersSettings.enumNstMode.NstOn Then
                If intNcDataType = enumCamDataType.Machine Then
                    'access5
                    SetCmdParaValue(_dbCmdSrcNstPrtAsmCnt, "ASMPRTFILENAME", strFilename)
                    If CInt(_dbCmdSrcNstPrtAsmCnt.ExecuteScalar) > 0 Then
                        _dtLog.Add(strFilename, clsGlobal.Rm.GetString("Msg_NstRelAsm", "Zusammenbau"))
                        SetCmdParaValue(_dbCmdSrcNstPrtAsmSel, "ASMPRTFILENAME", strFilename)
                        Dim dbDr As System.Data.Common.DbDataReader = _dbCmdSrcNstPrtAsmSel.ExecuteReader
                        While dbDr.Read
                            If _intExpMode = enumExpMode.DataCopyFilesMove Or _
                            _intExpMode = enumExpMode.DataMoveFilesMove Then
                                bolErr = True
                            End If
                            _dtLog.Add(strFilename, _
                                       String.Concat(vbTab, dbDr.GetString(0)))
                        End While
                        dbDr.Close()
                    End If
                    SetCmdParaValue(_dbCmdSrcNstPrtOrdCnt, "ORDPRTFILENAME", strFilename)
                    If CInt(_dbCmdSrcNstPrtOrdCnt.ExecuteScalar) > 0 Then
                        _dtLog.Add(strFilename, clsGlobal.Rm.GetString("Msg_NstRelOrd", "Auftrag"))
                        SetCmdParaValue(_dbCmdSrcNstPrtOrdSel, "ORDPRTFILENAME", strFilename)
                        Dim dbDr As System.Data.Common.DbDataReader = _dbCmdSrcNstPrtOrdSel.ExecuteReader
                        While dbDr.Read
                            If _intExpMode = enumExpMode.DataCopyFilesMove Or _
                            _intExpMode = enumExpMode.DataMoveFilesMove Then
                                bolErr = True
                            End If
                            _dtLog.Add(strFilename, _
                                       String.Concat(vbTab, dbDr.GetString(0)))
                        End While
                        dbDr.Close()
                    End If
                    SetCmdParaValue(_dbCmdSrcNstPrtPrgCnt, "PRGPRTFILENAME", strFilename)
                    If CInt(_dbCmdSrcNstPrtPrgCnt.ExecuteScalar) > 0 Then
                        _dtLog.Add(strFilename, clsGlobal.Rm.GetString("Msg_NstRelPrg", "Programm"))
                        SetCmdParaValue(_dbCmdSrcNstPrtPrgSel, "PRGPRTFILENAME", strFilename)
                        Dim dbDr As System.Data.Common.DbDataReader = _dbCmdSrcNstPrtPrgSel.ExecuteReader
                        While dbDr.Read
                            If _intExpMode = enumExpMode.DataCopyFilesMove Or _
                            _intExpMode = enumExpMode.DataMoveFilesMove Then
                                bolErr = True
                            End If
                            _dtLog.Add(strFilename, _
                                       String.Concat(vbTab, dbDr.GetString(0)))
                        End While
                        dbDr.Close()
                    End If
                ElseIf intNcDataType = enumCamDataType.Assembly Then
                    SetCmdParaValue(_dbCmdSrcNstAsmOrdCnt, "ORDASMFILENAME", strFilename)
                    If CInt(_dbCmdSrcNstAsmOrdCnt.ExecuteScalar) > 0 Then
                        _dtLog.Add(strFilename, clsGlobal.Rm.GetString("Msg_NstRelOrd", "Auftrag"))
                        SetCmdParaValue(_dbCmdSrcNstAsmOrdSel, "ORDASMFILENAME", strFilename)
                        Dim dbDr As System.Data.Common.DbDataReader = _dbCmdSrcNstAsmOrdSel.ExecuteReader
                        While dbDr.Read
                            If _intExpMode = enumExpMode.DataCopyFilesMove Or _
                            _intExpMode = enumExpMode.DataMoveFilesMove Then
                                bolErr = True
                            End If
                            _dtLog.Add(strFilename, _
                                       String.Concat(vbTab, dbDr.GetString(0)))
                        End While
                        dbDr.Close()
                    End If
                    SetCmdParaValue(_dbCmdSrcNstAsmPrgCnt, "PRGASMFILENAME", strFilename)
                    If CInt(_dbCmdSrcNstAsmPrgCnt.ExecuteScalar) > 0 Then
                        _dtLog.Add(strFilename, clsGlobal.Rm.GetString("Msg_NstRelPrg", "Programm"))
                        SetCmdParaValue(_dbCmdSrcNstAsmPrgSel, "PRGASMFILENAME", strFilename)
                        Dim dbDr As System.Data.Common.DbDataReader = _dbCmdSrcNstAsmPrgSel.ExecuteReader
                        While dbDr.Read
                            If _intExpMode = enumExpMode.DataCopyFilesMove Or _
                            _intExpMode = enumExpMode.DataMoveFilesMove Then
                                bolErr = True
                            End If
                            _dtLog.Add(strFilename, _
                                       String.Concat(vbTab, dbDr.GetString(0)))
                        End While
                        dbDr.Close()
                    End If
                ElseIf intNcDataType = enumCamDataType.Order Then
                    SetCmdParaValue(_dbCmdSrcNstOrdPrgCnt, "PRGORDFILENAME", strFilename)
                    If CInt(_dbCmdSrcNstOrdPrgCnt.ExecuteScalar) > 0 Then
                        _dtLog.Add(strFilename, clsGlobal.Rm.GetString("Msg_NstRelPrg", "Programm"))
                        SetCmdParaValue(_dbCmdSrcNstOrdPrgSel, "PRGORDFILENAME", strFilename)
                        Dim dbDr As System.Data.Common.DbDataReader = _dbCmdSrcNstOrdPrgSel.ExecuteReader
                        While dbDr.Read
                            If _intExpMode = enumExpMode.DataCopyFilesMove Or _
                            _intExpMode = enumExpMode.DataMoveFilesMove Then
                                bolErr = True
                            End If
                            _dtLog.Add(strFilename, _
                                       String.Concat(vbTab, dbDr.GetString(0)))
                        End While
                        dbDr.Close()
                    End If
                End If
            End If
            If bolErr Then Return False

            Dim camDataSrc As New CamData(clsGlobal.Country, dtSrcD.Rows(0), dtSrcM.Rows(0))
            ' A record with a reference electrode keeps its files here.
            If Not camDataSrc.HasRefElectrode Then
                Dim camFilesSrc As New CamFiles(camDataSrc, clsGlobal.Depth, clsGlobal.FileSearchMode)

                Dim lstFile As New List(Of String)
                ' The list comes from the source files only, with zip entries left out.
                lstFile = camFilesSrc.GetLstFileWithoutZipEntries
                Dim lstErrDel As New List(Of String)
                Dim intDel As enumCamIoStatus
                intDel = EvteVik.EvteVik.FilesDelete(lstFile, False, False, False, lstErrDel)
                bolErr = lstErrDel.Count <> 0
                If bolErr Then _dtLog.Add(camDataSrc.Filename, String.Join(vbCrLf, lstErrDel.ToArray))
                If intDel = enumCamIoStatus.Cancel Then
                    _cancelAll = True
                ElseIf intDel = enumCamIoStatus.Done Then
                    _bolDrSrcFilesDel = True
                    EvteVik.EvteVik.DirectoriesDelete(camFilesSrc.lstDirDel)
                End If

                ' After a cancel, no record is deleted and True is returned.
                If _cancelAll Then Return True
                camFilesSrc = Nothing
                camDataSrc = Nothing
            End If

            ' The row is deleted only in DataMoveFilesMove, and only when file deletion had no
            ' errors.
            If Not bolErr AndAlso _intExpMode = enumExpMode.DataMoveFilesMove Then
                ' This method does no key casing, so the delete uses the name as passed.
                clsNst.NstPrgDelete(_DbDcSrc.Pf, _DbDcSrc.CnnStr, strFilename, intNcDataType)
                _bolDrSrcDel = True
            End If
            Return Not bolErr
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Sets the value of the first parameter of dbCmd whose SourceColumn equals key without regard
    ''' to case. DateTime values are checked against the same window that SetCmdParaValues uses.
    ''' </summary>
    Private Sub SetCmdParaValue(ByRef dbCmd As System.Data.Common.DbCommand, _
                                ByVal key As String, ByVal value As Object)
        ' Other parameters keep whatever value the previous call gave them. That is why every
        ' method sets each of a command's parameters before running it.
        For Each param As System.Data.Common.DbParameter In dbCmd.Parameters
            ' Parameters are matched on SourceColumn with both sides lower-cased, so callers may
            ' pass "Filename" for a FILENAME parameter. Only the first match is set. A key with no
            ' matching parameter is ignored without error.
            If param.SourceColumn.ToLower = key.ToLower Then
                param.Value = value
                ' A date outside the window below is sent as NULL rather than passed on. A date
                ' inside it loses its fraction of a second, so 14:05:07.835 is written as
                ' 14:05:07.
                If param.DbType = DbType.DateTime AndAlso value IsNot DBNull.Value Then
                    Dim dateMinValue As New Date(1753, 1, 1, 12, 0, 0)
                    Dim dateMaxValue As New Date(9999, 12, 13, 11, 59, 59)
                    Dim dat As Date = DirectCast(value, Date)
                    If dat < dateMinValue Then
                        param.Value = DBNull.Value
                    ElseIf dat > dateMaxValue Then
                        param.Value = DBNull.Value
                    Else
                        param.Value = New Date(param.Value.Year, param.Value.Month, param.Value.Day, _
                                               param.Value.Hour, param.Value.Minute, param.Value.Second)
                    End If
                End If
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Fills every parameter of dbCmd from the column of dt with the same name. It applies the date
    ''' window and turns blank strings into NULL.
    ''' </summary>
    Private Sub SetCmdParaValues(ByRef dbCmd As System.Data.Common.DbCommand, ByVal dt As DataRow)
        Dim dateMinValue As New Date(1753, 1, 1, 12, 0, 0)
        Dim dateMaxValue As New Date(9999, 12, 13, 11, 59, 59)
        ' Every parameter is assigned on each call, so none keeps a value from the previous
        ' record.
        For Each param As System.Data.Common.DbParameter In dbCmd.Parameters
            ' Each parameter takes the row's column of the same name, so the row must contain
            ' every parameter's SourceColumn or the DataRow indexer throws.
            param.Value = dt(param.SourceColumn)
            ' This uses the same date window as SetCmdParaValue: values out of range become NULL,
            ' values in range are cut to whole seconds.
            If param.DbType = DbType.DateTime Then
                ' A NULL date passes through as NULL, without a range check.
                If IsDBNull(dt(param.SourceColumn)) = False Then
                    Dim dat As Date = DirectCast(dt(param.SourceColumn), Date)
                    If dat < dateMinValue Then
                        param.Value = DBNull.Value
                    ElseIf dat > dateMaxValue Then
                        param.Value = DBNull.Value
                    Else
                        param.Value = New Date(param.Value.Year, param.Value.Month, param.Value.Day, _
                                               param.Value.Hour, param.Value.Minute, param.Value.Second)
                    End If
                End If
            ElseIf param.DbType = DbType.String Then
                ' A string that is empty or only whitespace is written as NULL, so a cell holding
                ' "   " arrives in the destination as NULL.
                If IsDBNull(dt(param.SourceColumn)) = False AndAlso _
                        dt(param.SourceColumn).ToString.Trim.Length = 0 Then
                    param.Value = DBNull.Value
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns True for any log row, including notices about skipped records or listed nesting
    ''' links, not only hard errors.
    ''' </summary>
    Public Function HasErros() As Boolean
        Return _dtLog.Rows.Count <> 0
    End Function

    ''' <summary>
    ''' Shows the log through clsDtLog's own dialog and returns that dialog's result.
    ''' </summary>
    Public Function ShowDialog() As DialogResult
        Return _dtLog.ShowDialog
    End Function

    ''' <summary>
    ''' Shows the log through clsDtLog's task dialog and returns its result.
    ''' </summary>
    Public Function ShowDialogTask() As DialogResult
        Return _dtLog.ShowDialogTask
    End Function

    ''' <summary>
    ''' Collects the txt values of every log row whose key equals key, one value per line.
    ''' </summary>
    Public Function LogToKey(ByVal key As String) As String
        Dim strLog As New System.Text.StringBuilder
        ' Single quotes are doubled for the DataTable.Select filter, so key A'B becomes 'A''B'. A
        ' null key is searched as an empty key.
        Dim strKey As String = If(key, "").Replace("'", "''")
        For Each row As DataRow In _dtLog.Select(String.Format("key = '{0}'", strKey))
            strLog.AppendLine(row("txt").ToString)
        Next
        ' With no matching row, the result is an empty string.
        Return strLog.ToString
    End Function

    ''' <summary>
    ''' Restores a record from a zip made by ExportToZip into the destination database and unpacks
    ''' its files. The zip is the only source, and no source database is read.
    ''' </summary>
    Public Function ImportFromZip(ByVal zipFile As String) As Boolean
        Try
            _bolDrSrcUpd = False
            _bolDrSrcDel = False
            _bolDrSrcFilesDel = False
            Dim bolErr As Boolean = False
            ' The zip name is used only for log entries until the stored FILENAME is read from the
            ' XML, so a suffix in the zip name never becomes part of the record name.
            Dim strFilename As String = System.IO.Path.GetFileNameWithoutExtension(zipFile)
            Dim camDataXml As String = Nothing
            ' The typed set supplies the NcData and Machine tables that ReadXml fills.
            Dim dsXmlData As New clsDsNcData
            Try
                ' A Nothing result is logged as a missing entry. Any exception while reading lands
                ' in the Catch below.
                camDataXml = EvteVik.EvteVik.ZipEntryToString(zipFile, "NcData.xml")
                If camDataXml Is Nothing Then
                    bolErr = True
                    _dtLog.Add(strFilename, clsGlobal.Rm.GetString("Msg_ExportToDbZipEntryNcDataIsMissing", "The XML file: 'NCDATA.XML' is missing in the source zip file '{0}'!", strFilename))
                Else
                    ' The XML is read into the typed data set, and the rest of the method works on
                    ' its NcData and Machine tables.
                    Using reader As New System.IO.StringReader(camDataXml)
                        dsXmlData.ReadXml(reader)
                    End Using
                End If

            Catch ex As Exception
                ' Any failure while reading the zip or parsing the XML is reported as a damaged
                ' zip.
                bolErr = True
                _dtLog.Add(strFilename, clsGlobal.Rm.GetString("Msg_ExportToDbZipIsCorrupt", "The Source zip file '{0}' has been damaged!", strFilename))
            End Try
            If bolErr Then Return False
            ' The XML tables take the place of the source reads that ExportToDb does.
            Dim dtSrcD As DataTable = dsXmlData.Tables("NcData")
            If dtSrcD.Rows.Count = 0 Then
                bolErr = True
                _dtLog.Add(strFilename, clsGlobal.Rm.GetString("Msg_DtRowDMissingSrc", "Datensatz '{0}' fehlt in der Quell-Datenbank!", strFilename))
            End If
            If bolErr Then Return False
            ' From here on, log rows use the stored name. For example, P100_A.zip logs under
            ' P100_A until this point and under P100 after it.
            strFilename = dtSrcD.Rows(0)("Filename")
            Dim strMachine As String = dtSrcD.Rows(0)("Machine")

            Dim dtSrcM As DataTable = dsXmlData.Tables("Machine")
            If dtSrcM.Rows.Count = 0 Then
                bolErr = True
                _dtLog.Add(strFilename, clsGlobal.Rm.GetString("Msg_DtRowMMissingSrc", "Maschine '{0}' fehlt in der Quell-Datenbank!", strFilename))
            End If
            If bolErr Then Return False

            ' The keys are cased before the destination lookups, so the count, insert and update
            ' all use the same form.
            If _intPrimaryKeyCharacterCasing = CharacterCasing.Lower Then
                strMachine = strMachine.ToLower
                strFilename = strFilename.ToLower
                dtSrcM.Rows(0)("MACHINE") = dtSrcM.Rows(0)("MACHINE").ToString.ToLower
                dtSrcD.Rows(0)("MACHINE") = dtSrcD.Rows(0)("MACHINE").ToString.ToLower
                dtSrcD.Rows(0)("FILENAME") = dtSrcD.Rows(0)("FILENAME").ToString.ToLower
                dtSrcD.Rows(0)("PROGRAMNUMBER") = dtSrcD.Rows(0)("PROGRAMNUMBER").ToString.ToLower
            ElseIf _intPrimaryKeyCharacterCasing = CharacterCasing.Upper Then
                strMachine = strMachine.ToUpper
                strFilename = strFilename.ToUpper
                dtSrcM.Rows(0)("MACHINE") = dtSrcM.Rows(0)("MACHINE").ToString.ToUpper
                dtSrcD.Rows(0)("MACHINE") = dtSrcD.Rows(0)("MACHINE").ToString.ToUpper
                dtSrcD.Rows(0)("FILENAME") = dtSrcD.Rows(0)("FILENAME").ToString.ToUpper
                dtSrcD.Rows(0)("PROGRAMNUMBER") = dtSrcD.Rows(0)("PROGRAMNUMBER").ToString.ToUpper
            End If

            'dst3
            SetCmdParaValue(_dbCmdDstDCnt, "Filename", strFilename)
            ' The skip rules for existing or missing records are the same as in ExportToDb.
            Dim intAnzD As Integer = CInt(_dbCmdDstDCnt.ExecuteScalar)
            If intAnzD = 1 And _intExpRowModeD = enumExpRowModeD.Add Then
                _dtLog.Add(strFilename, clsGlobal.Rm.GetString("Msg_ExportToDbFilenameIsIgnore", "Filename:{0} is ignored!", strFilename))
                Return True
            End If
            If intAnzD = 0 And _intExpRowModeD = enumExpRowModeD.Update Then
                _dtLog.Add(strFilename, clsGlobal.Rm.GetString("Msg_ExportToDbFilenameIsMissing", "Filename:{0} is ignored!", strFilename))
                Return True
            End If
            ' The directory layout follows intDirDefaultMode, as in ExportToDb.
            Dim strDirJobNc(2) As String
            If _intDirDefaultMode = enumExpDirDefaultMode.DirDefM Then
                strDirJobNc(0) = EvteVik.EvteVik.PathCombine(_strDstDir, "$(Machine)\Job")
                strDirJobNc(1) = EvteVik.EvteVik.PathCombine(_strDstDir, "$(Machine)\Nc")
                strDirJobNc(2) = EvteVik.EvteVik.PathCombine(_strDstDir, "$(Machine)\Opt")
            Else
                strDirJobNc(0) = EvteVik.EvteVik.PathCombine(_strDstDir, "$(Filename)\Job")
                strDirJobNc(1) = EvteVik.EvteVik.PathCombine(_strDstDir, "$(Filename)\Nc")
                strDirJobNc(2) = EvteVik.EvteVik.PathCombine(_strDstDir, "$(Filename)\Opt")
            End If
            'dst1
            SetCmdParaValue(_dbCmdDstMCnt, "Machine", strMachine)
            Dim intAnzM As Integer = CInt(_dbCmdDstMCnt.ExecuteScalar)
            ' Machine insertion follows the same rules as in ExportToDb, including the
            ' per-instance list of inserted machines.
            If intAnzM = 0 And ((_intExpRowModeM And enumExpRowModeD.Add) = enumExpRowModeD.Add) And _
                    Not _lstDstM.Contains(strMachine, StringComparer.CurrentCultureIgnoreCase) Then
                SetCmdParaValues(_dbCmdDstMIns, dtSrcM.Rows(0))
                SetCmdParaValue(_dbCmdDstMIns, "PepsDirectory", strDirJobNc(0))
                SetCmdParaValue(_dbCmdDstMIns, "NcDirectory", strDirJobNc(1))
                SetCmdParaValue(_dbCmdDstMIns, "OptNcDirectory", strDirJobNc(2))
                _dbCmdDstMIns.Transaction = _DbCnnDst.BeginTransaction
                Try
                    intAnzM = _dbCmdDstMIns.ExecuteNonQuery
                    _dbCmdDstMIns.Transaction.Commit()
                    _lstDstM.Add(strMachine)
                Catch ex As Exception
                    _dbCmdDstMIns.Transaction.Rollback()
                    Throw
                End Try
            End If
            If intAnzM = 0 Then
                _dtLog.Add(strFilename, clsGlobal.Rm.GetString("Msg_ExportToDbMachineIsMissing", "Machine:{0} is missing in Destination!", strMachine))
                Return True
            End If

            'dst2
            If intAnzD = 0 And ((_intExpRowModeD And enumExpRowModeD.Add) = enumExpRowModeD.Add) Then
                SetCmdParaValues(_dbCmdDstDIns, dtSrcD.Rows(0))
                _dbCmdDstDIns.Transaction = _DbCnnDst.BeginTransaction
                Try
                    intAnzD = _dbCmdDstDIns.ExecuteNonQuery
                    _dbCmdDstDIns.Transaction.Commit()
                Catch ex As Exception
                    _dbCmdDstDIns.Transaction.Rollback()
                    Throw
                End Try
            ElseIf (_intExpRowModeD And enumExpRowModeD.Update) = enumExpRowModeD.Update Then
                SetCmdParaValues(_dbCmdDstDUpd, dtSrcD.Rows(0))
                _dbCmdDstDUpd.Transaction = _DbCnnDst.BeginTransaction
                Try
                    intAnzD = _dbCmdDstDUpd.ExecuteNonQuery
                    _dbCmdDstDUpd.Transaction.Commit()
                Catch ex As Exception
                    _dbCmdDstDUpd.Transaction.Rollback()
                    Throw
                End Try
            End If

            If intAnzD = 0 Then
                _dtLog.Add(strFilename, clsGlobal.Rm.GetString("Msg_ExportToDbFilenameIsMissing", "Filename:{0} is missing in Destination!", strFilename))
                Return True
            End If
            'dst4
            SetCmdParaValue(_dbCmdDstDSel, "Filename", strFilename)
            Dim dtDstD As New DataTable
            dtDstD.Load(_dbCmdDstDSel.ExecuteReader)
            If dtDstD.Rows.Count = 0 Then
                Return True
            End If

            'dst5
            SetCmdParaValue(_dbCmdMDstSel, "Machine", strMachine)
            Dim dtDstM As New DataTable
            dtDstM.Load(_dbCmdMDstSel.ExecuteReader)
            If dtDstM.Rows.Count = 0 Then
                Return True
            End If

            If _bolFileCopyJob Or _bolFileCopyNc Then
                ' The rows read from the XML carry the relative Job, Nc and Opt directories that
                ' ExportToZip wrote.
                Dim camDataSrc As New CamData(clsGlobal.Country, dtSrcD.Rows(0), dtSrcM.Rows(0))
                ' Source files are listed from the zip instead of the file system.
                Dim camFilesSrc As New CamFiles(camDataSrc, zipFile)

                Dim camDataDst As New CamData(clsGlobal.Country, dtDstD.Rows(0), dtDstM.Rows(0))
                Dim lstCamFilesCopy As List(Of List(Of String)) = camFilesSrc.GetCamFilesCopy(camDataDst, True, True, _intFileRenameMode, _intFileRenameModeDat, _intDatStructurMode)
                Dim lstErr As New List(Of String)
                ' ZipUncompressDb works through the copy list against zipFile, with the same flags
                ' that FilesCopy gets.
                Dim intRtn As enumCamIoStatus = EvteVik.EvteVik.ZipUncompressDb(zipFile, lstCamFilesCopy, _overWriteIterate, _overWrite, _errIterate, _errIgnore, lstErr)
                bolErr = lstErr.Count <> 0
                If bolErr Then _dtLog.Add(camDataSrc.Filename, String.Join(vbCrLf, lstErr.ToArray))
                If intRtn = enumCamIoStatus.Cancel Then
                    _cancelAll = True
                ElseIf intRtn = enumCamIoStatus.Done Then
                    ' In move modes the zip file itself is deleted, and no directories are
                    ' removed.
                    If _intExpMode = enumExpMode.DataCopyFilesMove Or _intExpMode = enumExpMode.DataMoveFilesMove Then
                        Dim lstFile As New List(Of String)
                        lstFile.Add(zipFile)
                        Dim lstErrDel As New List(Of String)
                        Dim intDel As enumCamIoStatus
                        intDel = EvteVik.EvteVik.FilesDelete(lstFile, False, False, False, lstErrDel)
                        bolErr = lstErrDel.Count <> 0
                        If bolErr Then _dtLog.Add(camDataSrc.Filename, String.Join(vbCrLf, lstErrDel.ToArray))
                        If intDel = enumCamIoStatus.Cancel Then
                            _cancelAll = True
                        ElseIf intDel = enumCamIoStatus.Done Then
                            ' Only the zip file is deleted, and bolDrSrcFilesDel reports that
                            ' deletion.
                            _bolDrSrcFilesDel = True
                        End If
                    End If
                End If
                ' After a cancel the method returns True and bolDrSrcDel stays False.
                If _cancelAll Then Return True
                camDataSrc = Nothing
                camDataDst = Nothing
                lstCamFilesCopy = Nothing
            End If

            If bolErr = False Then
                ' Only the flag is set here, and this method deletes nothing from a database.
                If Not bolErr AndAlso _intExpMode = enumExpMode.DataMoveFilesMove Then
                    _bolDrSrcDel = True
                End If
            End If
            Return Not bolErr
        Catch ex As Exception
            Try
                ' Unexpected errors are logged under the zip name and return False instead of
                ' being thrown. The delete flag is cleared so the caller keeps the source.
                _dtLog.Add(System.IO.Path.GetFileNameWithoutExtension(zipFile), ex.Message)
                _bolDrSrcDel = False
            Catch ex3 As Exception
                Throw
            End Try
        End Try
        ' Reached only after the outer Catch has logged an error.
        Return False
    End Function

    ''' <summary>
    ''' Brings in a record whose NcData row the caller supplies. The machine comes from the source
    ''' database, and strDirJob, strDirNc and strDirOpt tell where its files lie now.
    ''' </summary>
    Public Function ImportFiles(ByVal strFilename As String, _
                                ByVal dtSrcD As DataTable, _
                                ByVal strDirJob As String, _
                                ByVal strDirNc As String, _
                                ByVal strDirOpt As String) As Boolean
        Try
            _bolDrSrcUpd = False
            _bolDrSrcDel = False
            _bolDrSrcFilesDel = False
            Dim bolErr As Boolean = False
            ' dtSrcD is the caller's table, so the casing below also changes the caller's rows. It
            ' needs a Machine column, FILENAME and PROGRAMNUMBER when keys are re-cased, and every
            ' column that the destination insert or update uses.
            If dtSrcD.Rows.Count = 0 Then
                bolErr = True
                _dtLog.Add(strFilename, clsGlobal.Rm.GetString("Msg_DtRowDMissingSrc", "Datensatz '{0}' fehlt in der Quell-Datenbank!", strFilename))
            End If
            If bolErr Then Return False
            ' The record's Machine value must name a machine in the source database.
            Dim strMachine As String = dtSrcD.Rows(0)("Machine")
            'access2
            SetCmdParaValue(_dbCmdSrcMSel, "Machine", strMachine)
            ' The machine is read over the source connection, so DbDcSrcInit must have run.
            Dim dtSrcM As New DataTable
            dtSrcM.Load(_dbCmdSrcMSel.ExecuteReader)
            If dtSrcM.Rows.Count = 0 Then
                bolErr = True
                _dtLog.Add(strFilename, clsGlobal.Rm.GetString("Msg_DtRowMMissingSrc", "Maschine '{0}' fehlt in der Quell-Datenbank!", strFilename))
            End If
            If bolErr Then Return False

            ' The machine row is pointed at the caller's folders, with an empty or Nothing folder
            ' becoming NULL. This row is then used to locate the files to import.
            dtSrcM.Rows(0)("DirectoryType") = enumCamDirType.Empty
            ' Nothing and an empty string are treated alike.
            If strDirJob Is Nothing OrElse strDirJob.Length = 0 Then
                dtSrcM.Rows(0)("PepsDirectory") = DBNull.Value
            Else
                dtSrcM.Rows(0)("PepsDirectory") = strDirJob
            End If
            If strDirNc Is Nothing OrElse strDirNc.Length = 0 Then
                dtSrcM.Rows(0)("NcDirectory") = DBNull.Value
            Else
                dtSrcM.Rows(0)("NcDirectory") = strDirNc
            End If
            If strDirOpt Is Nothing OrElse strDirOpt.Length = 0 Then
                dtSrcM.Rows(0)("OptNcDirectory") = DBNull.Value
            Else
                dtSrcM.Rows(0)("OptNcDirectory") = strDirOpt
            End If
            ' AcceptChanges marks the edited machine row as Unchanged before it is used.
            dtSrcM.AcceptChanges()

            If _intPrimaryKeyCharacterCasing = CharacterCasing.Lower Then
                strMachine = strMachine.ToLower
                strFilename = strFilename.ToLower
                dtSrcM.Rows(0)("MACHINE") = dtSrcM.Rows(0)("MACHINE").ToString.ToLower
                dtSrcD.Rows(0)("MACHINE") = dtSrcD.Rows(0)("MACHINE").ToString.ToLower
                dtSrcD.Rows(0)("FILENAME") = dtSrcD.Rows(0)("FILENAME").ToString.ToLower
                dtSrcD.Rows(0)("PROGRAMNUMBER") = dtSrcD.Rows(0)("PROGRAMNUMBER").ToString.ToLower
            ElseIf _intPrimaryKeyCharacterCasing = CharacterCasing.Upper Then
                strMachine = strMachine.ToUpper
                strFilename = strFilename.ToUpper
                dtSrcM.Rows(0)("MACHINE") = dtSrcM.Rows(0)("MACHINE").ToString.ToUpper
                dtSrcD.Rows(0)("MACHINE") = dtSrcD.Rows(0)("MACHINE").ToString.ToUpper
                dtSrcD.Rows(0)("FILENAME") = dtSrcD.Rows(0)("FILENAME").ToString.ToUpper
                dtSrcD.Rows(0)("PROGRAMNUMBER") = dtSrcD.Rows(0)("PROGRAMNUMBER").ToString.ToUpper
            End If

            'dst3
            SetCmdParaValue(_dbCmdDstDCnt, "Filename", strFilename)
            Dim intAnzD As Integer = CInt(_dbCmdDstDCnt.ExecuteScalar)
            ' The skip rules for existing or missing records are the same as in ExportToDb.
            If intAnzD = 1 And _intExpRowModeD = enumExpRowModeD.Add Then
                _dtLog.Add(strFilename, clsGlobal.Rm.GetString("Msg_ExportToDbFilenameIsIgnore", "Filename:{0} is ignored!", strFilename))
                Return True
            End If
            If intAnzD = 0 And _intExpRowModeD = enumExpRowModeD.Update Then
                _dtLog.Add(strFilename, clsGlobal.Rm.GetString("Msg_ExportToDbFilenameIsMissing", "Filename:{0} is ignored!", strFilename))
                Return True
            End If
            Dim strDirJobNc(2) As String
            ' The destination layout here is always per filename, whatever intDirDefaultMode says.
            strDirJobNc(0) = EvteVik.EvteVik.PathCombine(_strDstDir, "$(Filename)\Job")
            strDirJobNc(1) = EvteVik.EvteVik.PathCombine(_strDstDir, "$(Filename)\Nc")
            strDirJobNc(2) = EvteVik.EvteVik.PathCombine(_strDstDir, "$(Filename)\Opt")
            'dst1
            SetCmdParaValue(_dbCmdDstMCnt, "Machine", strMachine)
            Dim intAnzM As Integer = CInt(_dbCmdDstMCnt.ExecuteScalar)
            If intAnzM = 0 And ((_intExpRowModeM And enumExpRowModeD.Add) = enumExpRowModeD.Add) And _
                    Not _lstDstM.Contains(strMachine, StringComparer.CurrentCultureIgnoreCase) Then
                SetCmdParaValues(_dbCmdDstMIns, dtSrcM.Rows(0))
                ' A newly inserted machine gets the destination layout, not the caller's folders
                ' set above.
                SetCmdParaValue(_dbCmdDstMIns, "PepsDirectory", strDirJobNc(0))
                SetCmdParaValue(_dbCmdDstMIns, "NcDirectory", strDirJobNc(1))
                SetCmdParaValue(_dbCmdDstMIns, "OptNcDirectory", strDirJobNc(2))
                _dbCmdDstMIns.Transaction = _DbCnnDst.BeginTransaction
                Try
                    intAnzM = _dbCmdDstMIns.ExecuteNonQuery
                    _dbCmdDstMIns.Transaction.Commit()
                    _lstDstM.Add(strMachine)
                Catch ex As Exception
                    _dbCmdDstMIns.Transaction.Rollback()
                    Throw
                End Try
            End If
            If intAnzM = 0 Then
                _dtLog.Add(strFilename, clsGlobal.Rm.GetString("Msg_ExportToDbMachineIsMissing", "Machine:{0} is missing in Destination!", strMachine))
                Return True
            End If

            'dst2
            If intAnzD = 0 And ((_intExpRowModeD And enumExpRowModeD.Add) = enumExpRowModeD.Add) Then
                SetCmdParaValues(_dbCmdDstDIns, dtSrcD.Rows(0))
                _dbCmdDstDIns.Transaction = _DbCnnDst.BeginTransaction
                Try
                    intAnzD = _dbCmdDstDIns.ExecuteNonQuery
                    _dbCmdDstDIns.Transaction.Commit()
                Catch ex As Exception
                    _dbCmdDstDIns.Transaction.Rollback()
                    Throw
                End Try
            ElseIf (_intExpRowModeD And enumExpRowModeD.Update) = enumExpRowModeD.Update Then
                SetCmdParaValues(_dbCmdDstDUpd, dtSrcD.Rows(0))
                _dbCmdDstDUpd.Transaction = _DbCnnDst.BeginTransaction
                Try
                    intAnzD = _dbCmdDstDUpd.ExecuteNonQuery
                    _dbCmdDstDUpd.Transaction.Commit()
                Catch ex As Exception
                    _dbCmdDstDUpd.Transaction.Rollback()
                    Throw
                End Try
            End If

            If intAnzD = 0 Then
                _dtLog.Add(strFilename, clsGlobal.Rm.GetString("Msg_ExportToDbFilenameIsMissing", "Filename:{0} is missing in Destination!", strFilename))
                Return True
            End If
            'dst4
            SetCmdParaValue(_dbCmdDstDSel, "Filename", strFilename)
            Dim dtDstD As New DataTable
            dtDstD.Load(_dbCmdDstDSel.ExecuteReader)
            If dtDstD.Rows.Count = 0 Then
                Return True
            End If

            'dst5
            SetCmdParaValue(_dbCmdMDstSel, "Machine", strMachine)
            Dim dtDstM As New DataTable
            dtDstM.Load(_dbCmdMDstSel.ExecuteReader)
            If dtDstM.Rows.Count = 0 Then
                Return True
            End If

            If _bolFileCopyJob Or _bolFileCopyNc Then
                Dim camDataSrc As New CamData(clsGlobal.Country, dtSrcD.Rows(0), dtSrcM.Rows(0))
                ' CamFiles searches from the caller's folders set on the machine row above.
                Dim camFilesSrc As New CamFiles(camDataSrc, clsGlobal.Depth, clsGlobal.FileSearchMode)

                Dim camDataDst As New CamData(clsGlobal.Country, dtDstD.Rows(0), dtDstM.Rows(0))
                Dim lstCamFilesCopy As List(Of List(Of String)) = camFilesSrc.GetCamFilesCopy(camDataDst, True, True, _
                                                                          _intFileRenameMode, _intFileRenameModeDat, _intDatStructurMode)
                Dim lstErr As New List(Of String)
                Dim intRtn As enumCamIoStatus = EvteVik.EvteVik.FilesCopy(lstCamFilesCopy, _
                                                _overWriteIterate, _overWrite, _errIterate, _errIgnore, lstErr)
                bolErr = lstErr.Count <> 0
                If bolErr Then _dtLog.Add(camDataSrc.Filename, String.Join(vbCrLf, lstErr.ToArray))
                If intRtn = enumCamIoStatus.Cancel Then
                    _cancelAll = True
                ElseIf intRtn = enumCamIoStatus.Done Then
                    ' In the move modes, the imported files are deleted from the caller's folders
                    ' after a copy that ended Done.
                    If _intExpMode = enumExpMode.DataCopyFilesMove Or _intExpMode = enumExpMode.DataMoveFilesMove Then
                        Dim lstFile As List(Of String) = camFilesSrc.GetLstFileWithoutZipEntries
                        Dim lstErrDel As New List(Of String)
                        Dim intDel As enumCamIoStatus
                        intDel = EvteVik.EvteVik.FilesDelete(lstFile, False, False, False, lstErrDel)
                        bolErr = lstErrDel.Count <> 0
                        If bolErr Then _dtLog.Add(camDataSrc.Filename, String.Join(vbCrLf, lstErrDel.ToArray))
                        If intDel = enumCamIoStatus.Cancel Then
                            _cancelAll = True
                        ElseIf intDel = enumCamIoStatus.Done Then
                            _bolDrSrcFilesDel = True
                            EvteVik.EvteVik.DirectoriesDelete(camFilesSrc.lstDirDel)
                        End If
                    End If
                End If
                If _cancelAll Then Return True

                camFilesSrc = Nothing
                camDataSrc = Nothing
                camDataDst = Nothing
                lstCamFilesCopy = Nothing
            End If

            ' As in ImportFromZip, only the flag is set; no row is deleted here.
            If Not bolErr AndAlso _intExpMode = enumExpMode.DataMoveFilesMove Then
                _bolDrSrcDel = True
            End If
            Return Not bolErr
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Prepares rows for writing: blank strings, dates and DATATYPE are handled in that order for
    ''' each table.
    ''' </summary>
    Public Shared Sub DataSetSetDbNullAndDateTimeAndDatatype(ByRef ds As DataSet)
        ' Each table of ds is handled in turn, every column and every row.
        For Each dt As DataTable In ds.Tables
            DataTableSetDbNull(dt)
            DataTableSetDateTime(dt)
            DataTableSetDataType(dt)
        Next
    End Sub

    ''' <summary>
    ''' Turns blank strings into NULL in every nullable string column. For example, "  " becomes
    ''' NULL, while "A " stays as it is.
    ''' </summary>
    Private Shared Sub DataTableSetDbNull(ByRef dt As DataTable)
        For Each dc As DataColumn In dt.Columns
            ' Only nullable string columns are touched, so NOT NULL columns keep their blanks.
            If dc.DataType Is GetType(String) AndAlso dc.AllowDBNull Then
                For Each drRow As DataRow In dt.Rows
                    If IsDBNull(drRow(dc.ColumnName)) = False AndAlso _
                            drRow(dc.ColumnName).ToString.Trim.Length = 0 Then
                        drRow(dc.ColumnName) = DBNull.Value
                    End If
                Next
            End If
        Next
    End Sub
    ''' <summary>
    ''' Moves every non-NULL date in a Date column into the window that runs from one hour after the
    ''' minimum to one hour before the maximum. Dates already in range, fractions of a second
    ''' included, are left as they are.
    ''' </summary>
    Private Shared Sub DataTableSetDateTime(ByRef dt As DataTable)
        Dim dateMinValue As New Date(1753, 1, 1, 12, 0, 0) ' 1. Jan. 1753
        Dim dateMaxValue As New Date(9999, 12, 13, 11, 59, 59)
        For Each dc As DataColumn In dt.Columns
            If dc.DataType Is GetType(Date) Then
                For Each drRow As DataRow In dt.Rows
                    ' NULL dates stay NULL.
                    If IsDBNull(drRow(dc.ColumnName)) = False Then
                        Dim dat As Date = drRow(dc.ColumnName)
                        ' Unlike SetCmdParaValue, which sends out-of-range dates as NULL, this
                        ' moves them one hour inside the bounds. A date before the minimum becomes
                        ' 13:00:00 on the minimum day.
                        If dat < dateMinValue Then
                            drRow(dc.ColumnName) = dateMinValue.AddHours(1)
                        ElseIf dat > dateMaxValue Then
                            ' The maximum minus one hour gives 13 December 9999 at 10:59:59.
                            drRow(dc.ColumnName) = dateMaxValue.AddHours(-1)
                        End If
                    End If
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Gives a NULL DATATYPE the value 0, so the written row holds a number there.
    ''' </summary>
    Private Shared Sub DataTableSetDataType(ByRef dt As DataTable)
        ' This applies only to a table named NcData or DATA, compared in lower case, and only to
        ' an Int16 DATATYPE column.
        If dt.TableName.ToLower = "ncdata" Or dt.TableName.ToLower = "data" Then
            For Each dc As DataColumn In dt.Columns
                If dc.DataType Is GetType(System.Int16) AndAlso dc.ColumnName.ToLower = "datatype" Then
                    For Each drRow As DataRow In dt.Rows
                        If IsDBNull(drRow(dc.ColumnName)) = True Then
                            ' The Integer 0 is stored in the Int16 column through the row's own
                            ' conversion.
                            drRow(dc.ColumnName) = 0
                        End If
                    Next
                End If
            Next
        End If
    End Sub
End Class
