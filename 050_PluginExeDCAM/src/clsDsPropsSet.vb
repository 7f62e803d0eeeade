' Holds a DataSet with a single PropsSet table that maps property names to string values, keyed by
' PropName. The constructor builds the schema. DataLoad then fills the table from an XML file in
' the common documents application folder, or with thirteen default name/value pairs when that
' file is absent. Localize sets each column caption through the shared resource manager in
' clsGlobal. Errors in these steps are shown in a message box and not rethrown.
Imports System.Runtime.Serialization
Imports System.Security.Permissions

<Serializable()>
Public Class clsDsPropsSet
    Inherits DataSet

    ''' <summary>
    ''' The serialization constructor hands the stored state to DataSet, so a deserialized instance
    ''' is rebuilt from the stream and Initialize is not run.
    ''' </summary>
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub

    <SecurityPermission(SecurityAction.Demand, SerializationFormatter:=True)>
    Public Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.GetObjectData(info, context)
    End Sub

    Public Sub New()
        MyBase.New()
        Me.Initialize()
    End Sub

    Private Sub Initialize()
        Try
            ' DataSetName is the root element name used by the DataSet's XML reading and writing,
            ' and the prefix of the resource keys built in Localize.
            Me.DataSetName = "DocumentElement"

            Dim t As DataTable

            t = Me.Tables.Add("PropsSet")
            t.Columns.Add(CreateDataColumn("PropName", GetType(System.String), MappingType.Element, 255))
            t.Columns.Add(CreateDataColumn("PropValue", GetType(System.String), MappingType.Element, 255))

            ' An upper bound of 0 gives a one-element array, so only PropName becomes the primary
            ' key. Adding a second row with the same PropName throws a ConstraintException.
            Dim PrimaryKeyColumns(0) As DataColumn
            Dim i As Integer
            For i = 0 To PrimaryKeyColumns.Length - 1
                PrimaryKeyColumns(i) = t.Columns(i)
            Next

            t.PrimaryKey = PrimaryKeyColumns
            t = Nothing

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' MaxLength 255 makes storing a longer string in either column throw, and that exception is
    ''' caught by the caller's handler.
    ''' </summary>
    Private Function CreateDataColumn(ByVal columnName As String, ByVal dataType As Type, ByVal type As MappingType, ByVal maxLength As Int32) As System.Data.DataColumn
        Return New System.Data.DataColumn(columnName, dataType) With {.ColumnMapping = type, .MaxLength = maxLength}
    End Function

    Private Function CreateDataColumn(ByVal columnName As String, ByVal dataType As Type, ByVal type As MappingType) As System.Data.DataColumn
        Return New System.Data.DataColumn(columnName, dataType) With {.ColumnMapping = type}
    End Function

    Public Sub Localize()
        Try
            For Each t As DataTable In Me.Tables
                For Each c As DataColumn In t.Columns
                    ' For the first column the key is
                    ' "DataSet_DocumentElement_Table_PropsSet_Column_PropName_Caption", and the
                    ' column name is passed as the second argument.
                    c.Caption = clsGlobal.Rm.GetString(String.Format("DataSet_{0}_Table_{1}_Column_{2}_Caption", Me.DataSetName, t.TableName, c.ColumnName), c.ColumnName)
                Next
            Next
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Sub DataLoad()
        Try
            ' The file name is the assembly name followed by "_DCAM_Properties.xml".
            Dim f = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppDir(), My.Application.Info.AssemblyName & "_DCAM_Properties.xml")
            If System.IO.File.Exists(f) Then
                Me.ReadXml(f)
            Else
                ' Each array follows the column order, so PropName comes first and PropValue
                ' second.
                With Me.Tables("PropsSet").Rows
                    .Add(New Object() {"dcam_program_name", "filename"})
                    .Add(New Object() {"dcam_program_number", "drawingnumber"})
                    .Add(New Object() {"dcam_output_path", "$(dir)"})
                    .Add(New Object() {"dcam_part_name", "name"})
                    .Add(New Object() {"dcam_part_number", "partnumber"})
                    .Add(New Object() {"dcam_commission", "adresstext"})
                    .Add(New Object() {"dcam_order_number", "ordernumber"})
                    .Add(New Object() {"dcam_part_release_number", "version"})
                    .Add(New Object() {"dcam_programmer", "programmer"})
                    .Add(New Object() {"dcam_creation_date", "createdate"})
                    .Add(New Object() {"dcam_release_date", "lasteditdate"})
                    .Add(New Object() {"dcam_work_sequence", "projectnumber"})
                    .Add(New Object() {"dcam_note", "projectname"})
                End With
            End If
            ' AcceptChanges marks the loaded or default rows Unchanged, so HasChanges and
            ' GetChanges report only edits made after loading.
            Me.AcceptChanges()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
End Class
