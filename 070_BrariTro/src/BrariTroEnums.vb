''' <summary>
''' Three enums list kinds of data provider, and each alias member takes the value of the member it
''' is set to, so the alias and that member compare equal.
''' </summary>
Public Enum enumDcPfType

    OleDb
    Sql
    Oracle
    Odbc
    Undefined
    Access = OleDb
    OleDbJet = OleDb
    Ole = OleDb
    MsSql = Sql
    SqlClient = Sql
End Enum
''' <summary>
''' pf_Unknown is 0, the value of an unset field.
''' </summary>
Public Enum EnumPfType
    pf_Unknown
    pf_OleDb
    pf_OracleClient
    pf_OracleManagedDataAccessClient
    pf_SqlClient
    Odbc
    Sqlite
    Postgres
    ''' <summary>
    ''' Aliases reuse earlier values and add no new numbers, so Access and OleDb both equal
    ''' pf_OleDb, which is 1.
    ''' </summary>
    Access = pf_OleDb
    OleDb = pf_OleDb
    Oracle = pf_OracleClient
    OracleManaged = pf_OracleManagedDataAccessClient
    OracleOdp = pf_OracleManagedDataAccessClient
    SqlServer = pf_SqlClient
    SqlClient = pf_SqlClient
End Enum
Public Enum enumDcSqlType

    OleDb
    Sql
    Oracle
End Enum
