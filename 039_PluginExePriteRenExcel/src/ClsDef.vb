' Pairs display texts with values in small holder objects, and builds a DataSet whose schema is
' created at construction. Each holder's ToString returns only its display text, while Value
' travels with the item. cbValDr also carries a source DataRow. clsDsDataLake creates two keyed
' tables with attribute-mapped, German-captioned columns, and Localize can be called afterwards to
' replace those captions.
Imports System.Text

Imports CamControls.clsCamNumbers
Imports GicCam
Imports GicDc
Imports GicIo
Imports MelneNor
Imports GicSettingsFull
Imports Newtonsoft.Json

''' <summary>
''' Display is what ToString reports, and Value holds the string that belongs with it.
''' </summary>
Public Class cbValStr
    Public Property Display As String
    Public Property Value As String
    Public Sub New(sDisplay As String, sValue As String)
        Me.Display = sDisplay
        Me.Value = sValue
    End Sub

    Public Overrides Function ToString() As String
        Return Display
    End Function
End Class
''' <summary>
''' Same pattern as cbValStr, but Value is an integer.
''' </summary>
Public Class cbValInt
    Public Property Display As String
    Public Property Value As Integer
    Public Sub New(sDisplay As String, iValue As Integer)
        Me.Display = sDisplay
        Me.Value = iValue
    End Sub

    Public Overrides Function ToString() As String
        Return Display
    End Function

End Class
''' <summary>
''' Keeps the DataRow the item was built from, so the full record can be read back from the item
''' itself.
''' </summary>
Public Class cbValDr
    Public Property Display As String
    Public Property Value As String
    Public Property DRow As DataRow
    Public Sub New(sDisplay As String, sValue As String, oDRow As DataRow)
        Me.Display = sDisplay
        Me.Value = sValue
        Me.DRow = oDRow
    End Sub

    Public Overrides Function ToString() As String
        Return Display
    End Function

End Class

''' <summary>
''' DataSet named "DataLake" whose two tables are built in the constructor; callers only add rows.
''' </summary>
Public Class clsDsDataLake
    Inherits DataSet

    Sub New()
        MyBase.New()

        Initialize()
    End Sub

    ''' <summary>
    ''' Builds both tables in order. Any exception is shown in a system-modal message box and
    ''' swallowed, which can leave the DataSet with only part of its schema.
    ''' </summary>
    Private Sub Initialize()
        Try
            Me.DataSetName = "DataLake"

            Dim oDT = Tables.Add("NcFile")
            oDT.Columns.Add(CreateDataColumn("FullFile", GetType(String), MappingType.Attribute, "Datei"))
            oDT.Columns.Add(CreateDataColumn("Filename", GetType(String), MappingType.Attribute, "Dateiname"))
            oDT.Columns.Add(CreateDataColumn("ExportUser", GetType(String), MappingType.Attribute, "Exporteur"))
            oDT.Columns.Add(CreateDataColumn("ExportDate", GetType(DateTime), MappingType.Attribute, "Exportiert"))
            oDT.Columns.Add(CreateDataColumn("ExportHash", GetType(String), MappingType.Attribute, "ExportHash"))

            ' The key array has one slot, so the loop takes only column 0. FullFile becomes the
            ' primary key, and adding a second row with the same path raises a constraint error.
            Dim pk(0) As DataColumn
            For i As Integer = 0 To pk.Length - 1
                pk(i) = oDT.Columns(i)
            Next
            oDT.PrimaryKey = pk
            oDT = Nothing
            ' Reuses the variable for the second table, whose key is likewise just column 0, ID.
            oDT = Tables.Add("T_Outlook")
            oDT.Columns.Add(CreateDataColumn("ID", GetType(Integer), MappingType.Attribute, "ID"))
            oDT.Columns.Add(CreateDataColumn("Status", GetType(Integer), MappingType.Attribute, "Senden"))
            oDT.Columns.Add(CreateDataColumn("SMTPAddress", GetType(String), MappingType.Attribute, "Email"))

            Dim pko(0) As DataColumn
            For i As Integer = 0 To pko.Length - 1
                pko(i) = oDT.Columns(i)
            Next
            oDT.PrimaryKey = pko
            oDT = Nothing


        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal)
        End Try

    End Sub


    ''' <summary>
    ''' Base overload. The others call it and then set a maximum length, a caption, or both, with
    ''' the last chaining through the length overload.
    ''' </summary>
    Private Function CreateDataColumn(ByVal columnName As String, ByVal dataType As System.Type, ByVal type As MappingType) As DataColumn
        Dim dc As New DataColumn(columnName, dataType)
        dc.ColumnMapping = type
        Return dc
    End Function

    Private Function CreateDataColumn(ByVal columnName As String, ByVal dataType As System.Type, ByVal type As MappingType, maxLength As Integer) As DataColumn
        Dim dc As DataColumn = CreateDataColumn(columnName, dataType, type)
        dc.MaxLength = maxLength
        Return dc
    End Function

    Private Function CreateDataColumn(ByVal columnName As String, ByVal dataType As System.Type, ByVal type As MappingType, columnCaption As String) As DataColumn
        Dim dc As DataColumn = CreateDataColumn(columnName, dataType, type)
        dc.Caption = columnCaption
        Return dc
    End Function
    Private Function CreateDataColumn(ByVal columnName As String, ByVal dataType As System.Type, ByVal type As MappingType, maxLength As Integer, columnCaption As String) As DataColumn
        Dim dc As DataColumn = CreateDataColumn(columnName, dataType, type, maxLength)
        dc.Caption = columnCaption
        Return dc
    End Function
    ''' <summary>
    ''' Uebersetzen aller Dataset Formuali
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Localize()


        ' Each caption key is built from the names, for example
        ' "DataSet_DataLake_Table_NcFile_Column_FullFile_Caption". The returned text overwrites
        ' the caption set in Initialize.
        For Each oDT As DataTable In Me.Tables
            For Each oDc As DataColumn In oDT.Columns
                ' Übersetzung
                oDc.Caption = clsGlobal.Rm.GetString($"DataSet_{Me.DataSetName}_Table_{oDT.TableName}_Column_{oDc.ColumnName}_Caption")
                ' An empty result falls back to the column name, so no caption is left blank.
                If oDc.Caption.Length = 0 Then
                    oDc.Caption = oDc.ColumnName
                End If

            Next
        Next


    End Sub


End Class
