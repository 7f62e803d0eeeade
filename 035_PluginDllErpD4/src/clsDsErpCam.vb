Imports System.Runtime.Serialization

''' <summary>
''' The ERP history of one record (kept in EXTRA.Memo01): per import its number (ID) and time
''' (IMPORT), the order line F1 to F9 and the five lines of F6 (F6_1 to F6_5).
''' </summary>
Public Class clsDsErpCam
  Inherits clsDsErp

  Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
    MyBase.New(info, context)
  End Sub

  Public Sub New()
    MyBase.New()
    DataSetName = "ERPCAM"
    With Tables(0)
      .TableName = "ITEM"
      .Columns.Add("ID", GetType(Integer)).SetOrdinal(0)
      .Columns.Add("IMPORT", GetType(Date)).SetOrdinal(1)
      For i As Integer = 1 To 5
        .Columns.Add("F6_" & i, GetType(String))
      Next
    End With
  End Sub

End Class
