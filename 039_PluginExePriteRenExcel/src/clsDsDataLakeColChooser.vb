''' <summary>
''' Builds the "DataLakeCols" DataSet with one table, "DataLakeCol", that has four string attribute
''' columns capped at 50 characters, with the first column, Key, as the primary key; schema errors
''' are shown in a message box, not thrown. DataLoad first reads a saved XML file if one exists and
''' accepts it, then loads and localizes a JalleLia.DsLayCols and merges its "LayCol" table in with
''' preserveChanges set, ignoring columns outside this schema, and accepts changes again so that all
''' rows end up unchanged. Localize swaps each caption for resource text keyed by DataSet, table and
''' column name, and falls back to the column name when that text is empty.
''' </summary>
Public Class clsDsDataLakeColChooser
    Inherits DataSet
    Public Sub New()
        MyBase.New()
        Initialize()
    End Sub
    'Initialize
    Private Sub Initialize()
        Try
            Me.DataSetName = "DataLakeCols"
            With Tables.Add("DataLakeCol")
                .Columns.Add(CreateDataColumn("Key", GetType(String), MappingType.Attribute, 50))
                .Columns.Add(CreateDataColumn("Datatype", GetType(String), MappingType.Attribute, 50))
                .Columns.Add(CreateDataColumn("Caption", GetType(String), MappingType.Attribute, 50))
                .Columns.Add(CreateDataColumn("DataLakeName", GetType(String), MappingType.Attribute, 50))
                Dim dac(0) As DataColumn
                Dim i As Integer
                For i = 0 To dac.Length - 1
                    dac(i) = .Columns(i)
                Next i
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
        Dim dataColumn As DataColumn = CreateDataColumn(columnName, dataType, type, maxLength)
        dataColumn.Caption = columnCaption
        Return dataColumn
    End Function

    'localize DataSet columns
    Public Sub Localize()
        For Each dt As DataTable In Tables
            For Each dc As DataColumn In dt.Columns
                dc.Caption = clsGlobal.Rm.GetString(String.Format("DataSet_{0}_Table_{1}_Column_{2}_Caption", DataSetName, dt.TableName, dc.ColumnName))
                If dc.Caption.Length = 0 Then
                    dc.Caption = dc.ColumnName
                End If
            Next
        Next
    End Sub

    'DataLoad
    Public Sub DataLoad(ByRef xmlFile As String)

        Try
            If System.IO.File.Exists(xmlFile) Then
                ReadXml(xmlFile)
                AcceptChanges()
            End If

            'Spalten NORSAVAN selber laden und Localize Texte aktualisieren
            Dim objColChooserLayCols As New JalleLia.DsLayCols()
            objColChooserLayCols.DataLoadLocalize()

            Dim objDt = objColChooserLayCols.Tables("LayCol")

            Me.Tables(0).Merge(objDt, True, MissingSchemaAction.Ignore)
            AcceptChanges()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
End Class
