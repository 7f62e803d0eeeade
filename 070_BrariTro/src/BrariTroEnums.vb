Public Enum enumDcPfType

    OleDb
    Sql
    Oracle
    Odbc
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
End Enum
Public Enum enumDcSqlType

    OleDb
    Sql
    Oracle
End Enum
