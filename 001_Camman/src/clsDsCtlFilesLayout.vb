Option Strict Off

Imports System.Data
Imports System.IO

''' <summary>
''' Typed DataSet whose schema, one table "DtNodeAppearance" keyed by "Key", is built in code rather
''' than loaded from a schema file.
''' </summary>
Public Class clsDsCtlFilesLayout
    Inherits System.Data.DataSet

#Region " Protected Constructor to allow the serialization operation over the Server-/Client-Remoting "

    ''' <summary>
    ''' This deserialization constructor does not call Initialize, so the table and its key come
    ''' from the serialized data instead.
    ''' </summary>
    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub

    ''' <summary>
    ''' Callers must hold serialization formatter permission before the base class writes the
    ''' DataSet's contents into info.
    ''' </summary>
    <Security.Permissions.SecurityPermission(Security.Permissions.SecurityAction.Demand, SerializationFormatter:=True)> _
    Public Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.GetObjectData(info, context)
    End Sub

#End Region

#Region " Constructor "

    Public Sub New()
        MyBase.New()
        ' Every instance made this way has the table and primary key in place before DataLoad or
        ' Localize runs.
        Initialize()
    End Sub

#End Region

#Region " Inizialization "

    Private Sub Initialize()
        ' A failure is shown to the user and then swallowed, so the DataSet can be left with only
        ' part of its schema.
        Try
            DataSetName = "DsCtlFilesLayout"

            ' The attribute mapping reads and writes each row as one element whose values are
            ' attributes.
            With Tables.Add("DtNodeAppearance")
                .Columns.Add("Key", GetType(System.String)).ColumnMapping = MappingType.Attribute
                .Columns.Add("BackColor", GetType(System.Int32)).ColumnMapping = MappingType.Attribute
                .Columns.Add("EventAfterFileCreate", GetType(System.String)).ColumnMapping = MappingType.Attribute

                ' The key is column 0, "Key". Each node key may appear only once.
                Dim PrimaryKeys(0) As Data.DataColumn
                ' Dim PrimaryKeys(0) creates an array of one element, so this loop takes only the
                ' first column.
                For i As Integer = 0 To PrimaryKeys.Length - 1
                    PrimaryKeys(i) = .Columns(i)
                Next
                ' Setting the primary key adds a unique constraint, so a second row with the same
                ' Key cannot be added.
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

    ''' <summary>
    ''' Returns a column that is not yet in any table, so the caller must add it to a table.
    ''' </summary>
    Private Function CreateDataColumn(ByVal columnName As String, ByVal dataType As System.Type, ByVal type As MappingType, ByVal maxLength As Integer) As System.Data.DataColumn
        Dim column As New System.Data.DataColumn(columnName, dataType)
        column.ColumnMapping = type
        column.MaxLength = maxLength
        Return column
    End Function

#End Region

#Region " Data-Methods "

    ''' <summary>
    ''' Clearing first makes a reload replace the data. If the file is missing, the table stays
    ''' empty.
    ''' </summary>
    Public Sub DataLoad(ByVal xmlFile As String)
        Try
            ' Clear removes the rows from every table but keeps the columns and the key.
            Clear()

            'read from xml:
            If File.Exists(xmlFile) Then ReadXml(xmlFile)
            ' Marks the loaded rows as unchanged.
            AcceptChanges()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Public Sub Localize()
        Try
            ' Captions are set for every table and column that exists at call time, so call this
            ' after Initialize has built the schema.
            For Each objTbl As DataTable In Tables
                For Each objCol As DataColumn In objTbl.Columns
                    ' The resource key looks like
                    ' "DataSet_DsCtlFilesLayout_Table_DtNodeAppearance_Column_BackColor_Caption".
                    objCol.Caption = clsGlobal.Rm.GetString(String.Format("DataSet_{0}_Table_{1}_Column_{2}_Caption", DataSetName, objTbl.TableName, objCol.ColumnName), objCol.ColumnName)
                Next
            Next
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

#End Region

End Class
