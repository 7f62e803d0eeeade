' Holds one grid key string per CAM data type and builds a localized lookup table of those types.
' GetUgKeyFromStruc and SetUgKeyFromStruc map an enumCamDataType value to the matching field of
' the structure, and GetDtCamDataType turns the enum values into table rows.
Imports Infragistics.Win.UltraWinGrid
Imports System.Data.OleDb
Imports MelneNor
Imports EvteVik.EvteVik
Imports MelneNorSerializable
Imports JalleLia

Public Class clsCamman

  Structure strucUgKeyStructure

    Dim All As String
    Dim Prt As String
    Dim Ord As String
    Dim Asm As String
    Dim Prg As String
    Dim Sht As String
    Dim Elc As String

  End Structure

  Public Shared Function GetUgKeyFromStruc(ByRef strucUgKey As strucUgKeyStructure, ByVal camDataType As JalleLia.enumCamDataType) As String

    If camDataType = enumCamDataType.All Then
      Return strucUgKey.All
    ElseIf camDataType = enumCamDataType.Prt Then
      Return strucUgKey.Prt
    ElseIf camDataType = enumCamDataType.Ord Then
      Return strucUgKey.Ord
    ElseIf camDataType = enumCamDataType.Asm Then
      Return strucUgKey.Asm
    ElseIf camDataType = enumCamDataType.Prg Then
      Return strucUgKey.Prg
    ElseIf camDataType = enumCamDataType.Sht Then
      Return strucUgKey.Sht
    ElseIf camDataType = enumCamDataType.Elc Then
      Return strucUgKey.Elc
    Else
      ' A type without a field yields an empty string; the setter below silently ignores such a
      ' type.
      Return ""
    End If

  End Function

  Public Shared Sub SetUgKeyFromStruc(ByRef strucUgKey As strucUgKeyStructure, ByVal camDataType As JalleLia.enumCamDataType, ByVal strUgKey As String)

    If camDataType = enumCamDataType.All Then
      strucUgKey.All = strUgKey
    ElseIf camDataType = enumCamDataType.Prt Then
      strucUgKey.Prt = strUgKey
    ElseIf camDataType = enumCamDataType.Ord Then
      strucUgKey.Ord = strUgKey
    ElseIf camDataType = enumCamDataType.Asm Then
      strucUgKey.Asm = strUgKey
    ElseIf camDataType = enumCamDataType.Prg Then
      strucUgKey.Prg = strUgKey
    ElseIf camDataType = enumCamDataType.Sht Then
      strucUgKey.Sht = strUgKey
    ElseIf camDataType = enumCamDataType.Elc Then
      strucUgKey.Elc = strUgKey
    End If

  End Sub

  Public Shared Function GetDtCamDataType(ByVal strKey As String) As System.Data.DataTable

    Dim dt As New DataTable("DataType")
    ' Columns are named after strKey, so a strKey of Type gives the columns Type and Type_Desc.
    dt.Columns.Add(strKey, GetType(Int32))
    dt.Columns.Add(strKey & "_Desc", GetType(String))
    ' The integer key column is the primary key, so each enum value can appear once and rows can
    ' be found by value.
    dt.PrimaryKey = New DataColumn() {dt.Columns(strKey)}

    For Each strEnum As Object In System.Enum.GetValues(GetType(JalleLia.enumCamDataType))
      Dim iEnumValue As Integer = CInt(strEnum)
      ' The enum value -1 is left out of the table.
      If iEnumValue <> -1 Then
        Dim strEnumName As String = System.Enum.GetName(GetType(JalleLia.enumCamDataType), iEnumValue)
        ' The display text comes from the resource key enumCamDataType_ plus the name, falling
        ' back to the bare enum name; e.g. Prt looks up enumCamDataType_Prt.
        strEnumName = clsGlobal.Rm.GetString("enumCamDataType_" & strEnumName, strEnumName)
        dt.Rows.Add(iEnumValue, strEnumName)
      End If
    Next
    Return dt

  End Function

End Class
