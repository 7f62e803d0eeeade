''' <summary>
''' Definiert die verwendeten Datenprovider für Zugriff auf Session-Datenbank
''' </summary>
Public Enum EnumPfType
  ''' <summary>
  ''' pf_Unknown is 0, so an unset EnumPfType reads as unknown.
  ''' </summary>
  pf_Unknown
  pf_OleDb
  pf_OracleClient
  pf_OracleManagedDataAccessClient
  pf_SqlClient
  pf_SqlServerCe
End Enum
