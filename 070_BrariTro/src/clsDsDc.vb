' Keeps a list of named database connections as a DataSet with one "Item" table, stored in an XML
' file. The parameterless constructor builds the table before any load or save. DataLoad reads the
' file and replaces each complete row's ConnectionString with the CnnStr of a BrariTroCls built
' from that row. DataSave does the same on a copy using CnnStrEncrypt, so this instance keeps the
' loaded strings. Localize fills column captions from resources.
Imports System
Imports System.Text
Imports System.Data
Imports System.Data.Odbc
Imports System.Security.Permissions
Imports System.Runtime.Serialization
Imports System.IO
Imports MelneNorResources

<Serializable()> _
Public Class clsDsDc
    Inherits DataSet

    Private _Password As String = "<password>"

#Region "Costruttori e Distruttori"
    ''' <summary>
    ''' Deserialization constructor: it does not call Initialize, so the table comes from the
    ''' serialized data.
    ''' </summary>
    Protected Sub New( _
        ByVal info As SerializationInfo, _
        ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub


    <SecurityPermission(SecurityAction.Demand, SerializationFormatter:=True)> _
    Public Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.GetObjectData(info, context)
    End Sub

    Public Sub New()
        MyBase.New()
        Initialize()
    End Sub
#End Region

    Private Sub Initialize()
        Try
            DataSetName = "Dc"

            With Tables.Add("Item")
                .Columns.Add(CreateDataColumn("Key", GetType(System.String), MappingType.Element))
                .Columns.Add(CreateDataColumn("DataProvider", GetType(System.String), MappingType.Element))
                .Columns.Add(CreateDataColumn("DataSource", GetType(System.String), MappingType.Element))
                .Columns.Add(CreateDataColumn("ConnectionString", GetType(System.String), MappingType.Element))
                ' P has one element, so the loop runs only for I = 0 and the primary key is the
                ' "Key" column alone. Rows.Find then looks rows up by Key.
                Dim P(0) As DataColumn
                Dim I As Integer
                For I = 0 To P.Length - 1
                    P(I) = .Columns(I)
                Next
                .PrimaryKey = P
            End With

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Function CreateDataColumn( _
        ByVal columnName As String, _
        ByVal dataType As Type, _
        ByVal type As MappingType) As DataColumn
        Dim column As DataColumn = New DataColumn(columnName, dataType)
        column.ColumnMapping = type
        Return column
    End Function

    Public Sub Localize()
        Try

            For Each oTable As DataTable In Tables
                For Each oColumn As DataColumn In oTable.Columns
                    ' The resource name is built from the dataset, table and column names, e.g.
                    ' "DataSet_Dc_Table_Item_Column_Key_Caption"; the column name is passed as the
                    ' second argument.
                    oColumn.Caption = BrariTroGlobal.RmI.GetString(String.Format("DataSet_{0}_Table_{1}_Column_{2}_Caption", DataSetName, oTable.TableName, oColumn.ColumnName), oColumn.ColumnName)
                Next
            Next

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub

    Public Sub DataLoad( _
        ByVal strFile As String)

        Try
            ' Clear runs first, so a missing file leaves an empty table with its columns in place.
            Clear()
            If File.Exists(strFile) Then
                ReadXml(strFile)
            End If

            ' --- nel file xml, imposto la definizione della connessione 13/07/2010 ---
            If Tables.Contains("Item") Then
                If Tables("Item").Columns.Contains("ConnectionString") Then
                    For Each oRow As DataRow In Tables("Item").Rows
                        ' Rows where any of the three columns is null are left unchanged.
                        If Not IsDBNull(oRow("DataSource")) And Not IsDBNull(oRow("DataProvider")) And Not IsDBNull(oRow("ConnectionString")) Then
                            Dim Dc As New BrariTroCls(oRow("DataSource"), oRow("DataProvider"), oRow("ConnectionString"))
                            If Dc.IsInit Then
                                oRow("ConnectionString") = Dc.CnnStr
                            End If
                        End If
                    Next
                End If
            End If

            ' Marks the loaded and converted rows as unchanged, so HasChanges afterwards reports
            ' only later edits.
            AcceptChanges()

        Catch ex As Exception
            ' Load and save errors go to the caller, unlike Initialize and Localize, which show a
            ' message box.
            Throw

        End Try
    End Sub

    Public Sub DataSave( _
        ByVal strFile As String)
        Try
            ' Clone copies only the schema and Merge adds the rows, so the change to CnnStrEncrypt
            ' below affects only the copy that is written.
            Dim ds As DataSet = Clone()
            ds.Merge(Me)
            ds.AcceptChanges()

            If ds.Tables.Contains("Item") Then
                If ds.tables("Item").Columns.Contains("ConnectionString") Then
                    For Each oRow As DataRow In ds.Tables("Item").Rows
                        If Not IsDBNull(oRow("DataProvider")) And Not IsDBNull(oRow("DataSource")) And Not IsDBNull(oRow("ConnectionString")) Then
                            Dim Dc As New BrariTroCls(oRow("DataSource"), oRow("DataProvider"), oRow("ConnectionString"))
                            If Dc.IsInit Then
                                oRow("ConnectionString") = Dc.CnnStrEncrypt
                            End If
                        End If
                    Next
                End If
            End If
            ds.AcceptChanges()

            ds.WriteXml(strFile)

        Catch ex As Exception
            Throw

        End Try
    End Sub


End Class
