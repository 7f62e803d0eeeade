''' <summary>
''' Numbers the kinds of data provider, with zero meaning the provider is unknown.
''' </summary>
Public Enum EnumPfType
    pf_Unknown = 0
    pf_OleDb = 1
    pf_OracleClient = 2
    pf_OracleManagedDataAccessClient = 3
    pf_SqlClient = 4
    pf_SqlServerCe = 5
End Enum
