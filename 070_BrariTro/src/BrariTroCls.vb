' Holds one database connection description, built from a pipe-delimited string or from separate
' parts. From the raw connection string it derives three variants: one with the plain password for
' opening connections, one with the password encrypted for storing, and one with the password
' masked for display. Init does this work, classifies the provider by its name and fills the key,
' catalog, user and file fields; every constructor except the empty one calls it. The connection
' methods then depend on _CnnStr and on the factory that Pf creates on first use. CheckCnnTables
' first calls GetDbVersion, which identifies the schema from which tables exist and how many
' columns they have.
Imports System.Windows.Forms.Design
Imports System.Drawing.Design
Imports System.ComponentModel
Imports System.IO
Imports System.Security.Cryptography
Imports System.Data
Imports System.Data.Common
Imports MelneNor
Imports GalbeVex
Imports GalbeVex.LocalizedClassDesigner
Imports GalbeVex.LocalizedObject
Imports GalbeVex.LocalizedEditor
Imports GalbeVex.LocalizedResourceManager

''' <summary>
''' The type converter and editor attributes let a property grid show and edit an instance.
''' Serializable lets the whole field set, including the cached factory, take part in binary
''' serialization.
''' </summary>
<TypeConverter(GetType(LocalizedDcConverter))>
<Editor(GetType(LocalizedDcEditor), GetType(System.Drawing.Design.UITypeEditor))>
<Serializable()>
<DefaultProperty("MySetting")>
Public Class BrariTroCls
    Inherits LocalizedObject
    Implements INotifyPropertyChanged
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' The key passed to MelneNorDbCrypt for both encrypting and decrypting the stored password.
    ''' </summary>
    Private _Password As String = "<ENCRYPTION_PASSWORD>"
    ''' <summary>
    ''' Raw connection string as supplied. Init parses it, and the three derived strings below come
    ''' from it.
    ''' </summary>
    Private _CnnStrBase As String = ""
    Private _DataSource As String = ""
    Private _DataProvider As String = ""
    ''' <summary>
    ''' Same key/value pairs as _CnnStrBase, but with the password decrypted. Every probe method
    ''' opens its connection with this value.
    ''' </summary>
    Private _CnnStr As String = ""
    ''' <summary>
    ''' Password replaced by "***". This is the only connection string exposed as browsable.
    ''' </summary>
    Private _CnnStrBrowsable As String = ""
    ''' <summary>
    ''' Password encrypted. ToString and _DataCnn carry this form so no plain password is written
    ''' out.
    ''' </summary>
    Private _CnnStrEncrypt As String = ""
    Private _DataProviderType As enumDcSqlType = enumDcSqlType.Sql
    Private _DataSqlType As enumDcSqlType = enumDcSqlType.Sql
    ''' <summary>
    ''' Name of the connection. If the caller gives none, Init builds it from parts of the
    ''' connection string.
    ''' </summary>
    Private _DataCnnKey As String = ""
    Private _DataSourceFile As String = ""
    Private _UserId As String = ""
    Private _DataCnn As String = ""
    ''' <summary>
    ''' Provider factory, resolved on first use of Pf and then reused. Clone copies this reference
    ''' rather than creating a new factory.
    ''' </summary>
    Private _Pf As DbProviderFactory = Nothing
    Private _InitialCatalog As String = ""

#Region "New"
    ''' <summary>
    ''' Leaves every string field empty. IsInit then returns False until a populated instance is
    ''' used instead.
    ''' </summary>
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Accepts "key|source|provider|cnnstr" when there are exactly four fields, and otherwise
    ''' "source|provider|cnnstr" positionally. For example "A|B|C" gives source A, provider B and
    ''' connection string C. A string with five or more fields uses only its first three. Nothing
    ''' leaves every field empty, and Init then returns at once.
    ''' </summary>
    Public Sub New(strDcStr As String)
        Try
            If strDcStr IsNot Nothing Then
                Dim split As String() = strDcStr.Split("|"c)
                Dim length As Integer = split.Length
                If length = 4 Then
                    If length >= 1 Then
                        _DataCnnKey = split(0).Trim()
                    End If
                    If length >= 2 Then
                        _DataSource = split(1)
                    End If
                    If length >= 3 Then
                        _DataProvider = split(2)
                    End If
                    If length >= 4 Then
                        _CnnStrBase = split(3)
                    End If
                Else
                    If length >= 1 Then
                        _DataSource = split(0)
                    End If
                    If length >= 2 Then
                        _DataProvider = split(1)
                    End If
                    If length >= 3 Then
                        _CnnStrBase = split(2)
                    End If
                End If
            End If

            ' Runs even when parsing filled nothing. Init returns immediately for an empty
            ' connection string.
            Init()

        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Init is called right after the fields are set. A Nothing connection string makes Init throw
    ''' on its Length check, and the exception is rethrown.
    ''' </summary>
    Public Sub New(strDataSource As String, strDataProvider As String, strCnnStr As String)
        Try
            _DataSource = strDataSource
            _DataProvider = strDataProvider
            _CnnStrBase = strCnnStr
            Init()
        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Same as the three-part constructor, but with an explicit key. Init keeps a non-empty key and
    ''' does not derive one.
    ''' </summary>
    Public Sub New(strDataCnnKey As String, strDataSource As String, strDataProvider As String, strCnnStr As String)
        Try
            _DataCnnKey = strDataCnnKey
            _DataSource = strDataSource
            _DataProvider = strDataProvider
            _CnnStrBase = strCnnStr
            Init()
        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' MemberwiseClone makes a shallow copy. Strings are immutable, so only the cached _Pf factory
    ''' is actually shared between original and clone.
    ''' </summary>
    Public Function Clone() As BrariTroCls
        Return CType(Me.MemberwiseClone(), BrariTroCls)
    End Function
#End Region 'New


#Region "Property"
    <LocalizedDisplayMode("Dc201")>
    <Category("DataConnection")>
    <Description("DataSource")>
    <DisplayName("DataSource")>
    <[ReadOnly](True)>
    <Browsable(False)>
    Public ReadOnly Property DataSource As String
        Get
            Return _DataSource
        End Get
    End Property
    <LocalizedDisplayMode("Dc202")>
    <Category("DataConnection")>
    <Description("DataProvider")>
    <DisplayName("DataProvider")>
    <[ReadOnly](True)>
    <Browsable(False)>
    Public ReadOnly Property DataProvider As String
        Get
            Return _DataProvider
        End Get
    End Property
    ''' <summary>
    ''' The plain-password connection string. It is marked non-browsable so the plain password stays
    ''' out of the property grid.
    ''' </summary>
    <LocalizedDisplayMode("Dc203")>
    <Category("DataConnection")>
    <Description("ConnectionString")>
    <DisplayName("ConnectionString")>
    <[ReadOnly](False)>
    <Browsable(False)>
    Public ReadOnly Property CnnStr As String
        Get
            Return _CnnStr
        End Get
    End Property
    <LocalizedDisplayMode("Dc205")>
    <Category("DataConnection")>
    <Description("ConnectionStringBrowsable")>
    <DisplayName("ConnectionStringBrowsable")>
    <[ReadOnly](True)>
    <Browsable(True)>
    Public ReadOnly Property CnnStrBrowsable As String
        Get
            Return _CnnStrBrowsable
        End Get
    End Property
    <LocalizedDisplayMode("Dc204")>
    <Category("DataConnection")>
    <Description("ConnectionStringEncrypt")>
    <DisplayName("ConnectionStringEncrypt")>
    <[ReadOnly](True)>
    <Browsable(False)>
    Public ReadOnly Property CnnStrEncrypt As String
        Get
            Return _CnnStrEncrypt
        End Get
    End Property
    <LocalizedDisplayMode("Dc206")>
    <Category("DataConnection")>
    <Description("DataProviderType")>
    <DisplayName("DataProviderType")>
    <[ReadOnly](True)>
    <Browsable(False)>
    Public ReadOnly Property DataProviderType As enumDcPfType
        Get
            ' Converts the stored enumDcSqlType value to enumDcPfType by a plain enum cast.
            Return CType(_DataProviderType, enumDcPfType)
        End Get
    End Property
    <LocalizedDisplayMode("Dc207")>
    <Category("DataConnection")>
    <Description("DataSqlType")>
    <DisplayName("DataSqlType")>
    <[ReadOnly](True)>
    <Browsable(False)>
    Public ReadOnly Property DataSqlType() As enumDcSqlType
        Get
            Return _DataSqlType
        End Get
    End Property
    <LocalizedDisplayMode("Dc208")>
    <Category("DataConnection")>
    <Description("DataConnectionKey")>
    <DisplayName("DataConnectionKey")>
    <[ReadOnly](True)>
    <Browsable(False)>
    Public ReadOnly Property DataCnnKey As String
        Get
            Return _DataCnnKey
        End Get
    End Property
    <LocalizedDisplayMode("Dc209")>
    <Category("DataConnection")>
    <Description("DataSourceFile")>
    <DisplayName("DataSourceFile")>
    <[ReadOnly](True)>
    <Browsable(False)>
    Public ReadOnly Property DataSourceFile As String
        Get
            Return _DataSourceFile
        End Get
    End Property
    <LocalizedDisplayMode("Dc210")>
    <Category("DataConnection")>
    <Description("UserId")>
    <DisplayName("UserId")>
    <[ReadOnly](True)>
    <Browsable(False)>
    Public ReadOnly Property UserId As String
        Get
            Return _UserId
        End Get
    End Property
    <LocalizedDisplayMode("Dc211")>
    <Category("DataConnection")>
    <Description("DataConnection")>
    <DisplayName("DataConnection")>
    <[ReadOnly](True)>
    <Browsable(False)>
    Public ReadOnly Property DataCnn As String
        Get
            Return _DataCnn
        End Get
    End Property
    <LocalizedDisplayMode("Dc212")>
    <Category("DataConnection")>
    <Description("ProviderFactory")>
    <DisplayName("ProviderFactory")>
    <[ReadOnly](True)>
    <Browsable(False)>
    Public ReadOnly Property Pf() As DbProviderFactory
        Get
            ' The factory is looked up once and then cached. Because of this, changing
            ' _DataProvider through a later Init does not change the factory already created.
            If _Pf Is Nothing Then
                ' Registration comes before the lookup so the provider name can be resolved.
                ' DbProviderFactories.GetFactory throws when the invariant name is not registered.
                System.Data.OleDb.Sqlite.AccessFactory.Register()
                _Pf = DbProviderFactories.GetFactory(_DataProvider)
            End If
            Return _Pf
        End Get
    End Property
    <LocalizedDisplayMode("Dc213")>
    <Category("DataConnection")>
    <Description("InitialCatalog")>
    <DisplayName("InitialCatalog")>
    <[ReadOnly](True)>
    <Browsable(False)>
    Public ReadOnly Property InitialCatalog() As String
        Get
            Return _InitialCatalog
        End Get
    End Property
    <Browsable(False)>
    Public ReadOnly Property DataCnnSetting() As System.Configuration.ConnectionStringSettings
        Get
            ' Name, connection string (with the plain password) and provider, as clsDbPf.Connection_Open takes them.
            Return New System.Configuration.ConnectionStringSettings(_DataCnnKey, _CnnStr, _DataProvider)
        End Get
    End Property
#End Region 'Property


#Region "ToString"
    Public Overrides Function ToString() As String
        ' Gives three fields, source|provider|encrypted connection string, without the key.
        ' Passing this back to New(String) takes the three-field branch, so Init decrypts the
        ' password again and derives the key again.
        Return String.Format("{0}|{1}|{2}", _DataSource, _DataProvider, _CnnStrEncrypt)
    End Function
#End Region 'ToString


#Region "Initialize"
    ''' <summary>
    ''' Derives every computed field from _CnnStrBase. It can be called again, but a key set on an
    ''' earlier call is then kept, because a new key is derived only while the key is empty.
    ''' </summary>
    Public Sub Init()
        Try
            ' An empty connection string leaves _CnnStr empty, so IsInit returns False for this
            ' instance.
            If _CnnStrBase.Length = 0 Then Exit Sub

            '_CnnStrBase evtl. Access x86 Provider auf x64 Provider umwandeln
            _CnnStrBase = clsAccdb.GetCnnStrX86OrX64Mdb(_CnnStrBase)

            'ConnectionString mit Passwort nach _CnnStr kopieren und das Passwort ggf. dekodieren
            Dim dic As Dictionary(Of String, String) = DictionaryConvertFromString(_CnnStrBase)
            ' Key lookups ignore case, because DictionaryConvertFromString builds the dictionary
            ' with OrdinalIgnoreCase. "Password=x" therefore matches. Only one of password/pwd is
            ' handled, and password wins if both are present.
            If dic.ContainsKey("password") Then
                dic("password") = PwdDecrypt(dic("password"))
            ElseIf dic.ContainsKey("pwd") Then
                dic("pwd") = PwdDecrypt(dic("pwd"))
            End If
            ' The order matters because dic is changed in place. Decryption runs first so _CnnStr
            ' holds the plain value. Encryption then receives that plain value, and masking runs
            ' last so "***" never reaches _CnnStr or _CnnStrEncrypt.
            _CnnStr = DictionaryConvertToString(dic)

            'ConnectionString mit Passwort nach _CnnStrEncrypt kopieren und das Passwort ggf. verschlüsseln (zur Persistenz in der Datenbank)
            If dic.ContainsKey("password") Then
                ' The value here is already plain after the decrypt step. So an input that arrived
                ' encrypted is encrypted again rather than encrypted twice.
                dic("password") = PwdEncrypt(dic("password"))
            ElseIf dic.ContainsKey("pwd") Then
                dic("pwd") = PwdEncrypt(dic("pwd"))
            End If
            _CnnStrEncrypt = DictionaryConvertToString(dic)

            'ConnectionString zur Anzeige mit maskiertem Passwort
            If dic.ContainsKey("password") Then
                dic("password") = "***"
            ElseIf dic.ContainsKey("pwd") Then
                dic("pwd") = "***"
            End If
            _CnnStrBrowsable = DictionaryConvertToString(dic)

            ' Collects the parts that make up the derived key, which are joined with "." at the
            ' end.
            Dim arydc As New List(Of String)
            ' The provider is classified by a case-insensitive substring of its name, in the order
            ' SqlClient, Oracle, OleDb. For example "System.Data.SqlClient" matches the first
            ' branch.
            If _DataProvider.IndexOf("SqlClient", StringComparison.CurrentCultureIgnoreCase) > -1 Then
                _DataProviderType = enumDcSqlType.Sql
                ' With "Data Source=SRV;Initial Catalog=Nest" the derived key becomes "SRV.Nest".
                If dic.ContainsKey("Data Source") Then
                    arydc.Add(dic("Data Source"))
                End If
                If dic.ContainsKey("Initial Catalog") Then
                    arydc.Add(dic("Initial Catalog"))
                    _InitialCatalog = dic("Initial Catalog")
                End If
            ElseIf _DataProvider.IndexOf("Oracle", StringComparison.CurrentCultureIgnoreCase) > -1 Then
                _DataProviderType = enumDcSqlType.Oracle
                If dic.ContainsKey("Data Source") Then
                    arydc.Add(dic("Data Source"))
                End If
                ' For Oracle the key is source plus user. For example "Data Source=ORCL;User
                ' ID=nc" gives "ORCL.nc".
                If dic.ContainsKey("User ID") Then
                    _UserId = dic("User ID")
                    arydc.Add(_UserId)
                End If
            ElseIf _DataProvider.IndexOf("OleDb", StringComparison.CurrentCultureIgnoreCase) > -1 Then
                _DataProviderType = enumDcSqlType.OleDb
                If dic.ContainsKey("Data Source") Then
                    ' Quotes are removed before the file name is taken. "Data
                    ' Source=\"C:\db\nc.accdb\"" stores C:\db\nc.accdb and adds "nc.accdb" to the
                    ' key.
                    _DataSourceFile = dic("Data Source").Replace("""", "")
                    arydc.Add(Path.GetFileName(_DataSourceFile))
                End If
            Else
                _DataProviderType = enumDcPfType.Undefined
                ' Any other provider contributes only the "DNS" entry, if present, to the key.
                If dic.ContainsKey("DNS") Then
                    arydc.Add(dic("DNS"))
                End If
            End If
            ' A key supplied by the constructor takes precedence. A derived key with no parts
            ' found is an empty string.
            If _DataCnnKey.Length = 0 Then
                _DataCnnKey = String.Join(".", arydc.ToArray())
            End If
            ' Sql and Oracle keep their own SQL type. Every other provider falls back to OleDb.
            If _DataProviderType = enumDcSqlType.Sql Then
                _DataSqlType = enumDcSqlType.Sql
            ElseIf _DataProviderType = enumDcSqlType.Oracle Then
                _DataSqlType = enumDcSqlType.Oracle
            ElseIf _DataProviderType = enumDcPfType.OleDb Then
                _DataSqlType = enumDcSqlType.OleDb
            Else
                _DataSqlType = enumDcSqlType.OleDb
            End If

            ' Combines key, source, provider and the encrypted connection string into one
            ' pipe-separated string.
            _DataCnn = String.Format("{0}     |{1}|{2}|{3}",
                                _DataCnnKey, _DataSource, _DataProvider, _CnnStrEncrypt)

        Catch ex As Exception
            Throw
        End Try
    End Sub
#End Region 'Initialize


#Region "IsInit"
    Public Function IsInit() As Boolean
        Try
            ' All three must be non-empty. Init fills _CnnStr only when the connection string was
            ' non-empty, so an unparsed instance reports False.
            If _DataProvider.Length > 0 And _DataSource.Length > 0 And _CnnStr.Length > 0 Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            Throw
        End Try
    End Function
#End Region 'IsInit


#Region "CheckCnn"
    ''' <summary>
    ''' Opens and closes a test connection with the plain-password string. It returns True on
    ''' success and False on any exception, including a failure to resolve the factory. The error is
    ''' shown only when bolMsg is True.
    ''' </summary>
    Public Function CheckCnn(bolMsg As Boolean) As Boolean
        Try
            Dim cnn As DbConnection = Pf.CreateConnection()
            cnn.ConnectionString = Me._CnnStr
            If cnn.State = ConnectionState.Closed Then
                cnn.Open()
            End If
            ' The Open check keeps Close from running on a connection that did not reach the Open
            ' state.
            If cnn.State = ConnectionState.Open Then
                cnn.Close()
            End If
            Return True

        Catch ex As Exception
            If bolMsg = True Then
                'GICONNECTIONERROR=Es konnte keine gültige Verbindung zur Datenbank '{0}' hergestellt werden!
                MyMsgBox.Show(BrariTroGlobal.RmI.GetString("Err_Cnn", "Verbindungsfehler: '{0}'", {DataCnnKey}) _
                              & vbNewLine & vbNewLine & ex.Message, MsgBoxStyle.Critical, Nothing)
            End If
            Return False
        End Try
    End Function
#End Region 'CheckCnn


#Region "CheckCnnTables"
    ''' <summary>
    ''' Succeeds only when GetDbVersion reports 4.3 or 5.0 and every required table can be queried.
    ''' Every failure path returns False, and a message is shown only when bolMsg is True.
    ''' </summary>
    Public Function CheckCnnTables(bolMsg As Boolean) As Boolean
        Try
            Dim strVersion As String = GetDbVersion()
            ' An empty version means GetDbVersion recognised no schema. Any other version is
            ' treated below as outdated.
            If strVersion = "4.3" Or strVersion = "5.0" Then
                'Datenbank wurde erfolgreich erkannt

                'Datenbanktabellen prüfen
                Dim aryTables As String() = New String() {
                    "FileLock", "FileLockTaskId", "Machine", "NcData", "NestAsm", "NestCfg", "NestCfgOrd", "NestCfgSheet",
                    "NestCut", "NestMode", "NestOrd", "NestPrg", "NestPrgPrt", "Serialnumber"}
                Dim sb As New System.Text.StringBuilder
                Dim strSql As String = String.Empty
                Dim strMin1Record As String = String.Empty
                Dim strNcData As String = String.Empty

                ' The provider kind is taken from the factory's type name. This decides between
                ' Oracle syntax and bracket/TOP syntax.
                Dim pfType As EnumPfType = clsDbPf.GetPfType(Pf.GetType.ToString())
                Select Case pfType
                    Case EnumPfType.Oracle, EnumPfType.OracleManaged
                        ' ROWNUM <= 0 returns no rows, but the statement still fails when the
                        ' table does not exist. That makes it a cheap existence test.
                        strMin1Record = "SELECT * FROM {0} WHERE ROWNUM <= 0"
                        ' For NcData the WHERE clause also references FILENAME, so a table without
                        ' that column fails the probe too.
                        strNcData = "SELECT * FROM {0} WHERE ROWNUM <= 0 AND FILENAME IS NULL"
                    Case Else
                        strMin1Record = "SELECT TOP 1 * FROM [{0}]"
                        strNcData = "SELECT TOP 1 * FROM [{0}] WHERE FILENAME IS NULL"
                End Select

                Dim cnn As DbConnection = Pf.CreateConnection()
                cnn.ConnectionString = _CnnStr
                If cnn.State = ConnectionState.Closed Then
                    cnn.Open()
                End If
                For Each strTable As String In aryTables
                    If strTable = "NcData" Then
                        strSql = String.Format(strNcData, strTable)
                    Else
                        strSql = String.Format(strMin1Record, strTable)
                    End If
                    Dim cmd As DbCommand = cnn.CreateCommand
                    cmd.CommandText = strSql
                    Try
                        ' ExecuteNonQuery is used only to run the statement. Any exception counts
                        ' the table as missing and adds its name to the list shown to the user.
                        Dim i As Integer = cmd.ExecuteNonQuery
                    Catch ex As Exception
                        sb.AppendLine(strTable)
                    End Try
                Next
                If cnn.State = ConnectionState.Open Then
                    cnn.Close()
                End If

                ' An empty builder means every probe succeeded.
                If sb.Length = 0 Then
                    Return True 'alle Tabellen vorhanden
                Else
                    If bolMsg = True Then
                        'GICCONNECTIONTABLESERROR=Es wurden nicht alle erforderliche Tabellen in der Datenbank '{0}' gefunden! Aktualisieren sie die Datenbank erneut aus der LorvoTroLocal.
                        MyMsgBox.Show(BrariTroGlobal.RmI.GetString("Err_CnnTables", "Verbindungsfehler: '{0}' folgende Tabellen fehlen: ", {DataCnnKey}) _
                                      & vbNewLine & vbNewLine & sb.ToString,
                                      MsgBoxStyle.Critical, Nothing)
                    End If
                    Return False 'nicht alle Tabellen vorhanden
                End If
            Else
                If bolMsg = True Then
                    ' An empty version string selects the "not supported" message. Any other
                    ' unmatched version selects the "outdated" message.
                    If strVersion.Length = 0 Then
                        'Die Datenbank ist nicht unterstützt!
                        MyMsgBox.Show(BrariTroGlobal.RmI.GetString("Err_DbIsUnkown", "Die Datenbank '{0}' wird nicht unterstützt!", {DataCnnKey}),
                                      MsgBoxStyle.Critical, Nothing)
                    Else
                        'Die Datenbank ist nicht aktuell!
                        MyMsgBox.Show(BrariTroGlobal.RmI.GetString("Err_DbNotCurrentVersion", "Die Datenbank '{0}' Version: {1} ist veraltet! Importieren Sie die Daten in eine Datenbank der Version 4.3!", {DataCnnKey, strVersion}),
                                      MsgBoxStyle.Critical, Nothing)
                    End If
                End If
                Return False

            End If

        Catch ex As Exception
            If bolMsg = True Then
                MyMsgBox.Show(BrariTroGlobal.RmI.GetString("Err_Cnn", "Verbindungsfehler: '{0}'", {DataCnnKey}) _
                              & vbNewLine & vbNewLine & ex.Message, MsgBoxStyle.Critical, Nothing)
            End If
            Return False
        End Try
    End Function
#End Region 'CheckCnnTables


#Region "GetDbVersion"
    ''' <summary>
    ''' Identifies the schema version from which tables exist and how many columns they have. It
    ''' returns "" when nothing matches. The connection is disposed in Finally on every path.
    ''' </summary>
    Public Function GetDbVersion() As String
        Dim cnn As DbConnection = Nothing
        Try
            Dim strVersion As Object = ""

            'Datenbanktabellen prüfen
            Dim dic As New Dictionary(Of String, DataTable)
            Dim arySearchTables As String()
            cnn = Pf.CreateConnection()
            cnn.ConnectionString = Me._CnnStr
            If cnn.State = ConnectionState.Closed Then
                cnn.Open()
            End If

            'GICS-Datenbank
            arySearchTables = New String() {"NCDATA", "NESTORD", "DATA"}
            DicAddTable(dic, arySearchTables, cnn)

            'GICL-Datenbank (Connection-Dictionary-Version 3.x)
            If dic.Count = 0 Then
                arySearchTables = New String() {"NC_DATA"}
                DicAddTable(dic, arySearchTables, cnn)
            End If

            'Access-Datenbank (Connection-Dictionary-Version 3.x)
            If dic.Count = 0 Then
                'alte Version (3.5.x) [Tests: OK]
                arySearchTables = New String() {"NC-Datenbank"}
                DicAddTable(dic, arySearchTables, cnn)
            End If

            ' The three checks are independent, and each one overwrites strVersion. The NCDATA
            ' result therefore wins over an NC_DATA result.
            If dic.ContainsKey("NC-Datenbank") Then
                ' Any NC-Datenbank column count other than 33 gives "1.0".
                Select Case dic("NC-Datenbank").Columns.Count
                    Case 23
                        strVersion = "1.0"
                    Case 33
                        strVersion = "2.1"
                    Case Else
                        strVersion = "1.0"
                End Select
            End If
            If dic.ContainsKey("NC_DATA") Then
                ' A column count not listed here leaves the version empty. CheckCnnTables then
                ' reports the database as unsupported.
                Select Case dic("NC_DATA").Columns.Count
                    Case 39
                        strVersion = "3.0"
                    Case 54
                        strVersion = "3.5.0"
                    Case 64
                        strVersion = "3.5.1"
                    Case 65
                        strVersion = "3.5.2"
                    Case 69
                        strVersion = "3.5.3"
                End Select
            End If

            If dic.ContainsKey("NCDATA") Then
                ' The count excludes ORDAT_SEQUENCE, because DicAddTable removes it before
                ' storing. A table with 91 columns including ORDAT_SEQUENCE counts as 90.
                Select Case dic("NCDATA").Columns.Count
                    Case 90
                        If dic("NCDATA").Columns.Contains("COMMENT") Then
                            strVersion = "4.0"
                        Else
                            ' This extra table is probed only here. Its column count separates 4.1
                            ' (at most 6) from 4.1.1.
                            arySearchTables = New String() {"NESTORDERPART"}
                            DicAddTable(dic, arySearchTables, cnn)
                            If dic("NESTORDERPART").Columns.Count <= 6 Then
                                strVersion = "4.1"
                            Else
                                strVersion = "4.1.1"
                            End If
                        End If
                    Case 95
                        ' When DATA is present, the NESTORD column count picks 4.2 (9) or 4.3 (10
                        ' or any other). When DATA is absent, the result is 5.0.
                        If dic.ContainsKey("DATA") Then
                            Select Case dic("NESTORD").Columns.Count
                                Case 9
                                    strVersion = "4.2"
                                Case 10
                                    strVersion = "4.3"
                                Case Else
                                    strVersion = "4.3"
                            End Select
                        Else
                            strVersion = "5.0"
                        End If
                End Select
            End If

            Return CType(strVersion, String)

        Catch ex As Exception
            Throw
        Finally
            If cnn IsNot Nothing Then
                cnn.Dispose()
            End If
        End Try
    End Function
    ''' <summary>
    ''' Loads the schema of each named table into its own DataTable and stores it in dic under the
    ''' exact search name. A table whose query throws is left out, so dic.Count tells the caller
    ''' whether any table was found.
    ''' </summary>
    Private Sub DicAddTable(ByRef dic As Dictionary(Of String, DataTable), ByRef aryTable As String(), ByRef cnn As DbConnection)
        Dim aryExcludeColumns As String() = New String() {"ORDAT_SEQUENCE"}
        Dim strMin1Record As String = "SELECT * FROM [{0}]"
        ' Oracle connections are detected by their type name and get unbracketed table names.
        If cnn.GetType.ToString.IndexOf("ORACLE", StringComparison.CurrentCultureIgnoreCase) > -1 Then
            strMin1Record = "SELECT * FROM {0}"
        End If
        Dim dt As DataTable = Nothing
        Dim cmd As DbCommand = Nothing

        For Each strTable As String In aryTable
            dt = New DataTable
            cmd = cnn.CreateCommand
            cmd.CommandText = String.Format(strMin1Record, strTable)
            Try
                ' SchemaOnly loads the column definitions without reading any rows.
                dt.Load(cmd.ExecuteReader(CommandBehavior.SchemaOnly))
                ' ORDAT_SEQUENCE is removed so that it does not count toward the column totals
                ' GetDbVersion compares.
                For Each strExcludeColumn As String In aryExcludeColumns
                    If dt.Columns.Contains(strExcludeColumn) Then
                        dt.Columns.Remove(strExcludeColumn)
                    End If
                Next
                ' A name already in dic makes Add throw. That exception is swallowed, so the first
                ' stored schema is kept.
                dic.Add(strTable, dt)
            Catch ex As Exception
            End Try
        Next
    End Sub
#End Region 'GetDbVersion


#Region "NcDataIsTable"
    ''' <summary>
    ''' Probes Data, Electrode, Nest and Extra in order and stops at the first table that answers.
    ''' Each failure before that sets the result to True. If Data answers first the result is False;
    ''' if Data fails and Electrode answers it is True; if all four fail it is True. A failure to
    ''' open the connection returns False.
    ''' </summary>
    Public Function NcDataIsTable() As Boolean
        Try
            Dim bol As Boolean = False
            Dim aryTables As String() = New String() {
            "Data", "Electrode", "Nest", "Extra"}
            Dim sb As New System.Text.StringBuilder
            Dim strMin1Record As String = String.Empty

            Dim pfType As EnumPfType = clsDbPf.GetPfType(Pf.GetType.ToString())
            Select Case pfType
                Case EnumPfType.Oracle, EnumPfType.OracleManaged
                    strMin1Record = "SELECT * FROM {0} WHERE ROWNUM <= 0"
                Case Else
                    strMin1Record = "SELECT TOP 1 * FROM [{0}]"
            End Select

            Dim cnn As DbConnection = Pf.CreateConnection()
            cnn.ConnectionString = _CnnStr
            If cnn.State = ConnectionState.Closed Then
                cnn.Open()
            End If
            For Each strTable As String In aryTables
                Dim cmd As DbCommand = cnn.CreateCommand
                cmd.CommandText = String.Format(strMin1Record, strTable)
                Try
                    Dim i As Integer = cmd.ExecuteNonQuery
                    Exit For
                Catch ex As Exception
                    bol = True
                End Try
            Next
            If cnn.State = ConnectionState.Open Then
                cnn.Close()
            End If

            Return bol

        Catch ex As Exception
            Return False
        End Try
    End Function
#End Region 'NcDataIsTable


#Region "IsDbReadOnly"
    ''' <summary>
    ''' Tests whether the database accepts writes. It inserts a row with a new GUID into MACHINE
    ''' inside a transaction and rolls back in both outcomes. A successful insert returns False, a
    ''' failed insert returns True, and a failure before the insert, such as opening the connection,
    ''' returns False.
    ''' </summary>
    Public Function IsDbReadOnly() As Boolean
        Try
            Dim bol As Boolean = True

            Dim cnn As DbConnection = Pf.CreateConnection()
            cnn.ConnectionString = _CnnStr
            If cnn.State = ConnectionState.Closed Then
                cnn.Open()
            End If

            Dim cmd As DbCommand = cnn.CreateCommand
            cmd.CommandText = "INSERT INTO MACHINE (MACHINE) VALUES(@MACHINE)"
            Dim param As DbParameter = cmd.CreateParameter
            param.ParameterName = "@MACHINE"
            param.DbType = DbType.String
            ' A GUID string has 36 characters, which fits within the declared size of 100.
            param.Size = 100
            param.Value = Guid.NewGuid.ToString
            cmd.Parameters.Add(param)
            clsDbPf.CommandFix(cmd)
            ' The transaction lets the test row be discarded by Rollback, so a successful check
            ' leaves no row behind.
            cmd.Transaction = cnn.BeginTransaction
            Try
                Dim i As Integer = cmd.ExecuteNonQuery
                cmd.Transaction.Rollback()
                bol = False

            Catch ex As Exception
                cmd.Transaction.Rollback()
            End Try

            If cnn.State = ConnectionState.Open Then
                cnn.Close()
            End If

            Return bol

        Catch ex As Exception
            Return False
        End Try
    End Function
#End Region 'IsDbReadOnly


#Region "Private Methods"
    ''' <summary>
    ''' An empty string is returned unchanged, because it fails the length test.
    ''' </summary>
    Private Function PwdDecrypt(strPwd As String) As String
        ' Fewer than 24 characters is plain. A longer value counts as encrypted only if it decrypts
        ' and encrypts back to itself; otherwise it is a plaintext password and stays as it is.
        If strPwd.Length > 0 And strPwd.Length >= 24 Then
            Try
                Dim strPlain As String = MelneNorDbCrypt.DecryptString(strPwd, _Password)
                If MelneNorDbCrypt.EncryptString(strPlain, _Password) = strPwd Then Return strPlain
            Catch ex As Exception
            End Try
        End If
        Return strPwd
    End Function
    ''' <summary>
    ''' An empty value is returned unchanged, so an empty password stays empty in _CnnStrEncrypt.
    ''' </summary>
    Private Function PwdEncrypt(strPwd As String) As String
        ' Gets the plain password from PwdDecrypt, so every length is encrypted.
        If strPwd.Length > 0 Then
            Return MelneNorDbCrypt.EncryptString(strPwd, _Password)
        End If
        Return strPwd
    End Function


    ''' <summary>
    ''' ByRef-ConnectionString
    ''' </summary>
    ''' <param name="strString"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function DictionaryConvertFromString(ByRef strString As String) As Dictionary(Of String, String)
        ' Keys are compared ignoring case, so lookups such as "data source" match any spelling of
        ' the case. Keys and values are not trimmed, so " Data Source" with a leading space does
        ' not match.
        Dim dic As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        ' Seperate properties and values
        Dim split() As String = strString.Split(";"c)
        ' Parse each pair
        For Each s As String In split
            ' The split stops at the first "=", so a value that itself contains "=" stays whole.
            ' "Pwd=a=b" gives key Pwd and value "a=b".
            Dim splitBetweenPropertyAndValue() As String = s.Split(New Char() {"="c}, 2)
            ' Add to dictionary
            Try
                ' A segment without "=", such as the empty one after a trailing ";", makes index 1
                ' throw, and that segment is skipped. For a duplicate key the first occurrence is
                ' kept.
                dic.Add(splitBetweenPropertyAndValue(0), splitBetweenPropertyAndValue(1))
            Catch ex As Exception
            End Try
        Next
        'Return
        Return dic
    End Function
    ''' <summary>
    ''' ByRef-Dictionary
    ''' </summary>
    ''' <param name="dic"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function DictionaryConvertToString(ByRef dic As Dictionary(Of String, String)) As String
        ' Writes the pairs back as key=value joined by ";", in dictionary enumeration order. Keys
        ' keep the spelling read from the input, and no trailing ";" is added.
        Dim sb As New System.Text.StringBuilder()
        For Each s As KeyValuePair(Of String, String) In dic
            If sb.Length = 0 Then
                sb.Append(s.Key & "=" & s.Value)
            Else
                sb.Append(";" & s.Key & "=" & s.Value)
            End If
        Next
        'Return
        Return sb.ToString
    End Function
#End Region 'Private Methods

End Class 'BrariTroCls
