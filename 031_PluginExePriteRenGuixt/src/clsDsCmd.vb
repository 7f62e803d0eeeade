' Defines a DataSet named "Cmds" with a single table "Cmd" that describes commands: key, caption,
' program, arguments, window style and batch and CSV directories. The public constructor builds
' that schema through Initialize. DataLoad then fills it from an XML file, and Localize sets
' column captions from clsGlobal.Rm. The serialization constructor and GetObjectData defer to
' DataSet so the set can be serialized as a whole.
Imports System.Data
Imports System.IO
Imports System.Text
Imports GalbeVex

<Serializable()> _
Public Class clsDsCmd

    Inherits DataSet
    ''' <summary>
    ''' Remembers the path last passed to DataLoad, even when that file did not exist.
    ''' </summary>
    Public XmlFile As String = ""

    'the following code implements serialization of a dataset

#Region "Serializing Dataset Support"

    ''' <summary>
    ''' Deserialization path; it skips Initialize because the base constructor restores the schema
    ''' and data from info.
    ''' </summary>
    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub

    <System.Security.Permissions.SecurityPermission(System.Security.Permissions.SecurityAction.Demand, SerializationFormatter:=True)> _
    Public Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.GetObjectData(info, context)
    End Sub
#End Region

#Region "Contructors & Destructor"

    Public Sub New()
        Initialize()
    End Sub

#End Region

#Region "Private Methods"
    Private Sub Initialize()
        Try
            'set dataset name
            Me.DataSetName = "Cmds"
            'user table
            Dim tCmd As DataTable = Me.Tables.Add("Cmd")
            ' Attribute mapping makes each column an XML attribute on its Cmd element instead of a
            ' child element.
            tCmd.Columns.Add(CreateDataColumn("Key", GetType(String), MappingType.Attribute))
            tCmd.Columns.Add(CreateDataColumn("Caption", GetType(String), MappingType.Attribute))
            tCmd.Columns.Add(CreateDataColumn("Prg", GetType(String), MappingType.Attribute))
            tCmd.Columns.Add(CreateDataColumn("Args", GetType(String), MappingType.Attribute))
            tCmd.Columns.Add(CreateDataColumn("WinStyle", GetType(Integer), MappingType.Attribute))
            tCmd.Columns.Add(CreateDataColumn("BatDir", GetType(String), MappingType.Attribute))
            tCmd.Columns.Add(CreateDataColumn("CsvDir", GetType(String), MappingType.Attribute))

            ' These defaults fill rows added without those values. "$(Temp)" is stored as literal
            ' text.
            tCmd.Columns("WinStyle").DefaultValue = 0
            tCmd.Columns("BatDir").DefaultValue = "$(Temp)"
            tCmd.Columns("CsvDir").DefaultValue = "$(Temp)"

            ' keys(0) declares a one-element array, so the loop runs once and the primary key is
            ' column 0, "Key". Inserting a column before Key would change the key, and duplicate
            ' Key values then raise a constraint error.
            Dim keys(0) As DataColumn
            For i = 0 To keys.Length - 1
                keys(i) = tCmd.Columns(i)
            Next
            tCmd.PrimaryKey = keys
            tCmd = Nothing

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region

#Region "Protected & Private Methods"
    ''' <summary>
    ''' Same as the overload below, but also limits the column's MaxLength.
    ''' </summary>
    Private Function CreateDataColumn(ByVal columnName As String, ByVal dataType As Type, ByVal type As MappingType, ByVal maxLength As Integer) As DataColumn
        Return New DataColumn(columnName, dataType) With {.ColumnMapping = type, .MaxLength = maxLength}
    End Function

    Private Function CreateDataColumn(ByVal columnName As String, ByVal dataType As Type, ByVal type As MappingType) As DataColumn
        Return New DataColumn(columnName, dataType) With {.ColumnMapping = type}
    End Function


#End Region

#Region "Public Methods"
    ''' <summary>
    ''' Clearing first stops rows from an earlier file from mixing in. A missing file leaves the
    ''' table empty. AcceptChanges marks the loaded rows Unchanged, so later edits can be told apart
    ''' from the loaded data.
    ''' </summary>
    Public Sub DataLoad(ByVal strFile As String)
        Try
            ' first clear all
            Me.Clear()
            ' setting filename
            XmlFile = strFile
            'file exists & loading
            If File.Exists(strFile) Then
                'load data
                Me.ReadXml(strFile)
            End If
            ' accept changes
            Me.AcceptChanges()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Public Sub Localize()
        Try
            For Each dTable As DataTable In Me.Tables
                For Each dColumn As DataColumn In dTable.Columns
                    ' For the Prg column, the resource key is
                    ' "DataSet_Cmds_Table_Cmd_Column_Prg_Caption", and the column name is passed
                    ' as the second argument.
                    dColumn.Caption = clsGlobal.Rm.GetString(String.Format("DataSet_{0}_Table_{1}_Column_{2}_Caption", DataSetName, dTable.TableName, dColumn.ColumnName), dColumn.ColumnName)
                Next
            Next

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region


End Class
