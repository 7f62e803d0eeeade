' Builds the "DataLake" DataSet with one table, "NcFile", that describes NC files: path and name,
' export user, date, hash and file name, content hash, status, selection flag, unique ID with its
' status, and file system details. Every column is written to XML as an attribute and gets a
' German display caption. FullFile, the first column, is the primary key, so each full path can
' appear only once. Localize can later replace the captions with resource text.
Imports gicCtlPriteRenNumbers
Imports gicAppTools
Imports MelneNorDatabase

Public Class clsDsDataLakeUt
    Inherits DataSet
    Public Sub New()
        MyBase.New()
        Initialize()
    End Sub
    'Initialize
    Private Sub Initialize()
        ' Any failure goes to a system-modal message box and is swallowed, so the constructor
        ' still returns, possibly without the table or its key.
        Try
            Me.DataSetName = "DataLake"
            With Tables.Add("NcFile")
                ' These captions are the defaults shown until Localize runs; no MaxLength is set
                ' on any column here.
                .Columns.Add(CreateDataColumn("FullFile", GetType(String), MappingType.Attribute, "Datei"))
                .Columns.Add(CreateDataColumn("Filename", GetType(String), MappingType.Attribute, "CAMMAN-Dateiname"))
                .Columns.Add(CreateDataColumn("ExportUser", GetType(String), MappingType.Attribute, "Exporteur"))
                ' Typed columns such as DateTime, Int16, Int64 and Boolean throw on assignment of
                ' a value that cannot be converted to their type.
                .Columns.Add(CreateDataColumn("ExportDate", GetType(DateTime), MappingType.Attribute, "Exportiert"))
                .Columns.Add(CreateDataColumn("ExportHash", GetType(String), MappingType.Attribute, "ExportHash"))
                .Columns.Add(CreateDataColumn("Hash", GetType(String), MappingType.Attribute, "Hash"))
                .Columns.Add(CreateDataColumn("Status", GetType(Int16), MappingType.Attribute, "Status"))
                .Columns.Add(CreateDataColumn("DirBase", GetType(String), MappingType.Attribute, "Grundverzeichnis"))
                .Columns.Add(CreateDataColumn("Checked", GetType(Boolean), MappingType.Attribute, "Export"))
                .Columns.Add(CreateDataColumn("ExportFilename", GetType(String), MappingType.Attribute, "ExportFilename"))
                .Columns.Add(CreateDataColumn("UniqueID", GetType(String), MappingType.Attribute, "UniqueID"))
                .Columns.Add(CreateDataColumn("UniqueIDStatus", GetType(Int16), MappingType.Attribute, "UniqueID Status"))
                .Columns.Add(CreateDataColumn("FileInfoName", GetType(String), MappingType.Attribute, "Name"))
                .Columns.Add(CreateDataColumn("FileInfoLength", GetType(Int64), MappingType.Attribute, "Größe"))
                .Columns.Add(CreateDataColumn("FileInfoDirectory", GetType(String), MappingType.Attribute, "Ort"))
                .Columns.Add(CreateDataColumn("FileInfoIsReadOnly", GetType(Boolean), MappingType.Attribute, "Schreibgeschützt"))
                .Columns.Add(CreateDataColumn("FileInfoExists", GetType(Boolean), MappingType.Attribute, "Existiert"))
                .Columns.Add(CreateDataColumn("FileInfoExtension", GetType(String), MappingType.Attribute, "Dateityp"))
                .Columns.Add(CreateDataColumn("FileInfoCreationTime", GetType(DateTime), MappingType.Attribute, "Erstellt"))
                .Columns.Add(CreateDataColumn("FileInfoLastAccessTime", GetType(DateTime), MappingType.Attribute, "Letzter Zugriff"))
                .Columns.Add(CreateDataColumn("FileInfoLastWriteTime", GetType(DateTime), MappingType.Attribute, "Geändert"))
                .Columns.Add(CreateDataColumn("FileInfoAttributes", GetType(String), MappingType.Attribute, "Attribute"))
                ' New rows start unchecked instead of DBNull, so reading Checked as Boolean gives
                ' False.
                .Columns("Checked").DefaultValue = False

                ' dac has upper bound 0, so the loop copies only column 0, FullFile; a composite
                ' key needs a larger bound and the right column order.
                Dim dac(0) As DataColumn
                Dim i As Integer
                For i = 0 To dac.Length - 1
                    dac(i) = .Columns(i)
                Next i
                ' The key makes FullFile unique and non-null; adding a second row with the same
                ' path throws a ConstraintException.
                .PrimaryKey = dac
            End With
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.SystemModal Or MsgBoxStyle.Critical)
        End Try
    End Sub
    'Initialize
    Private Function CreateDataColumn(ByVal columnName As String, ByVal dataType As Type, ByVal type As MappingType) As DataColumn
        Return New DataColumn(columnName, dataType) With {.ColumnMapping = type}
    End Function
    'Initialize
    Private Function CreateDataColumn(ByVal columnName As String, ByVal dataType As Type, ByVal type As MappingType,
                                ByVal maxLength As Integer) As DataColumn
        Dim dataColumn As DataColumn = CreateDataColumn(columnName, dataType, type)
        dataColumn.MaxLength = maxLength
        Return dataColumn
    End Function
    'Initialize
    Private Function CreateDataColumn(ByVal columnName As String, ByVal dataType As Type, ByVal type As MappingType,
                                ByVal columnCaption As String) As DataColumn
        Dim dataColumn As DataColumn = CreateDataColumn(columnName, dataType, type)
        dataColumn.Caption = columnCaption
        Return dataColumn
    End Function
    'Initialize
    Private Function CreateDataColumn(ByVal columnName As String, ByVal dataType As Type, ByVal type As MappingType,
                                ByVal maxLength As Integer, ByVal columnCaption As String) As DataColumn
        ' Goes through the MaxLength overload first, then sets the caption.
        Dim dataColumn As DataColumn = CreateDataColumn(columnName, dataType, type, maxLength)
        dataColumn.Caption = columnCaption
        Return dataColumn
    End Function

    'localize DataSet columns
    Public Sub Localize()
        For Each dt As DataTable In Tables
            For Each dc As DataColumn In dt.Columns
                ' For example, the Status column looks up
                ' DataSet_DataLake_Table_NcFile_Column_Status_Caption.
                dc.Caption = clsGlobal.Rm.GetString(String.Format("DataSet_{0}_Table_{1}_Column_{2}_Caption", DataSetName, dt.TableName, dc.ColumnName))
                ' An empty resource text makes the caption the column name, not the German default
                ' set in Initialize.
                If dc.Caption.Length = 0 Then
                    dc.Caption = dc.ColumnName
                End If
            Next
        Next
    End Sub

End Class
