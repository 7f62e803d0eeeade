' A DataSet named "AddIns" with a single table "AddIn", whose rows are filled from an XML file.
' Initialize builds the schema in the constructor, and the primary key is the "Key" column.
' DataLoad replaces all rows with the file's content. Localize sets each column's caption from a
' resource lookup.
Option Strict Off

Imports System.Data
Imports System.IO

<Serializable()> Public Class clsDsAddins

    Inherits System.Data.DataSet

#Region " Protected Constructor to allow the serialization operation over the Server-/Client-Remoting "

    ''' <summary>
    ''' Deserialization constructor required for ISerializable types. It lets the base DataSet
    ''' rebuild tables and rows from the serialized stream.
    ''' </summary>
    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub

    ''' <summary>
    ''' Callers must hold the serialization-formatter permission. The data itself is written
    ''' entirely by the base DataSet.
    ''' </summary>
    <Security.Permissions.SecurityPermission(Security.Permissions.SecurityAction.Demand, SerializationFormatter:=True)> _
    Public Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.GetObjectData(info, context)
    End Sub

#End Region

#Region " Constructor "

    Public Sub New()
        MyBase.New()
        Initialize()
    End Sub

#End Region

#Region " Inizialization "

    ''' <summary>
    ''' All eleven columns use element mapping, so each field is read and written as a child element
    ''' of an AddIn element in XML.
    ''' </summary>
    Private Sub Initialize()
        Try
            DataSetName = "AddIns"

            With Tables.Add("AddIn")
                .Columns.Add(CreateDataColumn("Key", GetType(System.String), MappingType.Element))
                .Columns.Add(CreateDataColumn("Path", GetType(System.String), MappingType.Element))
                .Columns.Add(CreateDataColumn("Caption", GetType(System.String), MappingType.Element))
                .Columns.Add(CreateDataColumn("Show", GetType(System.Int16), MappingType.Element))
                .Columns.Add(CreateDataColumn("Extensions", GetType(System.String), MappingType.Element))
                .Columns.Add(CreateDataColumn("Image", GetType(System.Byte()), MappingType.Element))
                .Columns.Add(CreateDataColumn("Parameter", GetType(System.String), MappingType.Element))
                .Columns.Add(CreateDataColumn("FullFile", GetType(System.String), MappingType.Element))
                .Columns.Add(CreateDataColumn("Template", GetType(System.String), MappingType.Element))
                .Columns.Add(CreateDataColumn("WinStyle", GetType(System.Int16), MappingType.Element))
                .Columns.Add(CreateDataColumn("CallMode", GetType(System.Int16), MappingType.Element))

                ' VB declares the upper bound, so the array has one slot. The loop therefore makes
                ' only column 0, "Key", the primary key, and rows with a duplicate Key raise a
                ' constraint error.
                Dim PrimaryKeys(0) As Data.DataColumn
                For i As Integer = 0 To PrimaryKeys.Length - 1
                    PrimaryKeys(i) = .Columns(i)
                Next
                .PrimaryKey = PrimaryKeys
            End With

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

#End Region

#Region " Checked-Methods "
#End Region

#Region " Databinding "

    Private Function CreateDataColumn(ByVal columnName As String, ByVal dataType As System.Type, ByVal type As MappingType) As System.Data.DataColumn

        Dim column As New System.Data.DataColumn(columnName, dataType)
        column.ColumnMapping = type

        Return column
    End Function

#End Region

#Region " Data-Methods "

    ''' <summary>
    ''' A missing file leaves the table empty rather than failing. Read errors, such as duplicate
    ''' keys, are only reported.
    ''' </summary>
    Public Sub DataLoad()
        Try
            Clear()

            'read from xml:
            Dim strFile As String = clsGlobal.GetFileAddins()
            If File.Exists(strFile) Then ReadXml(strFile)

            ' Marks loaded rows as Unchanged, so later change tracking reports only edits made
            ' after loading.
            AcceptChanges()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Builds one resource name per column and passes the column name as the second argument. For
    ''' example, the Path column looks up "DataSet_AddIns_Table_AddIn_Column_Path_Caption".
    ''' </summary>
    Public Sub Localize()
        Try
            For Each objTbl As DataTable In Tables
                For Each objCol As DataColumn In objTbl.Columns
                    objCol.Caption = clsGlobal.Rm.GetString(String.Format("DataSet_{0}_Table_{1}_Column_{2}_Caption", DataSetName, objTbl.TableName, objCol.ColumnName), objCol.ColumnName)
                Next
            Next
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

#End Region

End Class
