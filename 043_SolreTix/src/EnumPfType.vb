''' <summary>
''' Enumerates provider kinds; pf_Unknown comes first, so it is the zero default.
''' </summary>
Public Enum EnumPfType
    pf_Unknown
    pf_OleDb
    pf_OracleClient
    pf_OracleManagedDataAccessClient
    pf_SqlClient
    pf_SqlServerCe
End Enum
