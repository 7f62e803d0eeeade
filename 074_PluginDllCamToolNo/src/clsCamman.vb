' Maps each enumCamDataType member to its own string slot in a key structure, with a getter and
' setter that cover the same members. Also builds a DataTable of the data types and their
' localized names.
Imports JalleLia
Imports MelneNorResources

Public Class clsCamman
    ''' <summary>
    ''' A value type holding one key string per data type. Callers must pass it ByRef, or
    ''' SetUgKeyFromStruc would change only a copy.
    ''' </summary>
    Public Structure strucUgKeyStructure
        Public All As String
        Public Prt As String
        Public Ord As String
        Public Asm As String
        Public Prg As String
        Public Sht As String
        Public Elc As String
    End Structure
    Public Shared Function GetUgKeyFromStruc(ByRef strucUgKey As strucUgKeyStructure, ByVal camDataType As enumCamDataType) As String
        Select Case camDataType
            Case enumCamDataType.All
                Return strucUgKey.All
            Case enumCamDataType.Prt
                Return strucUgKey.Prt
            Case enumCamDataType.Ord
                Return strucUgKey.Ord
            Case enumCamDataType.Asm
                Return strucUgKey.Asm
            Case enumCamDataType.Prg
                Return strucUgKey.Prg
            Case enumCamDataType.Sht
                Return strucUgKey.Sht
            Case enumCamDataType.Elc
                Return strucUgKey.Elc
            ' A value outside the listed members returns an empty string and raises no exception.
            Case Else
                Return ""
        End Select
    End Function
    ''' <summary>
    ''' The same member-to-field mapping as GetUgKeyFromStruc. An unmatched type leaves the
    ''' structure unchanged.
    ''' </summary>
    Public Shared Sub SetUgKeyFromStruc(ByRef strucUgKey As strucUgKeyStructure, ByVal camDataType As enumCamDataType, ByVal strUgKey As String)
        Select Case camDataType
            Case enumCamDataType.All
                strucUgKey.All = strUgKey
            Case enumCamDataType.Prt
                strucUgKey.Prt = strUgKey
            Case enumCamDataType.Ord
                strucUgKey.Ord = strUgKey
            Case enumCamDataType.Asm
                strucUgKey.Asm = strUgKey
            Case enumCamDataType.Prg
                strucUgKey.Prg = strUgKey
            Case enumCamDataType.Sht
                strucUgKey.Sht = strUgKey
            Case enumCamDataType.Elc
                strucUgKey.Elc = strUgKey
        End Select
    End Sub

    ''' <summary>
    ''' Column names come from strKey: "Type" gives columns "Type" (Integer) and "Type_Desc"
    ''' (String). The primary key on the integer column lets Rows.Find look up a type and makes the
    ''' table reject duplicate rows.
    ''' </summary>
    Public Shared Function GetDtCamDataType(ByVal strKey As String) As DataTable
        Dim dt As New DataTable
        dt.Columns.Add(strKey, GetType(Integer))
        dt.Columns.Add(strKey & "_Desc", GetType(String))
        dt.PrimaryKey = New DataColumn() {dt.Columns(strKey)}
        For Each item As Integer In [Enum].GetValues(GetType(enumCamDataType))
            ' All is left out, so the table has one row for each other member.
            If item <> enumCamDataType.All Then
                Dim strValue As String = [Enum].GetName(GetType(enumCamDataType), item)
                ' The resource key is built from the member name, so Prt looks up
                ' "enumCamDataType_Prt". The plain name is passed as the second argument.
                strValue = clsGlobal.Rm.GetString("enumCamDataType_" & strValue, strValue)
                dt.Rows.Add(item, strValue)
            End If
        Next
        Return dt
    End Function

End Class
