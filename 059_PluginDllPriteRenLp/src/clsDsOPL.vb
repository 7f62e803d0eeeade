' Defines a serializable DataSet named OPL that holds two linked tables, NcDataNew and NcDataOrg,
' with every column mapped as an XML attribute. The parameterless constructor builds the schema
' through Initialize. Initialize creates each column with CreateDataColumn, sets both primary keys
' by column position and joins the tables on their Id columns. The serialization constructor
' instead lets DataSet rebuild schema and rows from the stream. Localize runs later against a grid
' and only rewrites column captions, taken from grid headers or from resources, so the schema must
' already exist when it is called.
Imports System.Runtime.Serialization

''' <summary>
''' The attribute, the protected constructor and GetObjectData together let formatter-based
''' serialization recreate this subclass; both members only delegate to DataSet, which writes and
''' reads the tables, keys and relations itself.
''' </summary>
<Serializable()> Public Class clsDsOpl
    Inherits DataSet

    'serialization
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub

    ''' <summary>
    ''' Callers must hold SerializationFormatter permission; the body adds nothing beyond the output
    ''' DataSet produces on its own.
    ''' </summary>
    <System.Security.Permissions.SecurityPermission(System.Security.Permissions.SecurityAction.Demand, SerializationFormatter:=True)>
    Public Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.GetObjectData(info, context)
    End Sub

    Sub New()
        ' Builds the fixed schema, so every new instance starts with both tables empty and the
        ' relation in place.
        Call Initialize()
    End Sub

    ''' <summary>
    ''' Column order matters here: both primary keys are taken by position from the first columns
    ''' added, so inserting a column ahead of Id or Filename changes the key. Any exception is shown
    ''' in a message box and swallowed, which leaves whatever tables and columns were added up to
    ''' that point.
    ''' </summary>
    Private Sub Initialize()
        Try
            ' DataSetName becomes the root element name when the set is written as XML, and it is
            ' also the first part of the resource keys built in Localize.
            Me.DataSetName = "OPL"

            With Me.Tables.Add("NcDataNew")
                ' MaxLength -1 means no length limit; every non-string column gets -1, and only
                ' string columns carry a real limit, such as 100 for Machine or 10 for Quantity.
                .Columns.Add(CreateDataColumn("Id", GetType(Integer), Data.MappingType.Attribute, -1))
                .Columns.Add(CreateDataColumn("Status", GetType(Int16), Data.MappingType.Attribute, -1))
                .Columns.Add(CreateDataColumn("Count", GetType(Integer), Data.MappingType.Attribute, -1))
                .Columns.Add(CreateDataColumn("Html", GetType(String), Data.MappingType.Attribute, -1))
                .Columns.Add(CreateDataColumn("Machine", GetType(String), Data.MappingType.Attribute, 100))
                .Columns.Add(CreateDataColumn("Name", GetType(String), Data.MappingType.Attribute, 100))
                .Columns.Add(CreateDataColumn("Quantity", GetType(String), Data.MappingType.Attribute, 10))
                .Columns.Add(CreateDataColumn("ElecMeasuredata", GetType(String), Data.MappingType.Attribute, 255))
                .Columns.Add(CreateDataColumn("ElecMaterial", GetType(String), Data.MappingType.Attribute, 50))
                .Columns.Add(CreateDataColumn("ElecShape", GetType(String), Data.MappingType.Attribute, 50))
                .Columns.Add(CreateDataColumn("ElecType", GetType(String), Data.MappingType.Attribute, 50))
                .Columns.Add(CreateDataColumn("ElecQuality", GetType(String), Data.MappingType.Attribute, 50))
                .Columns.Add(CreateDataColumn("Text07", GetType(String), Data.MappingType.Attribute, 255))
                'primary key
                Dim objPk(0) As DataColumn
                ' The key array has length one, so the loop takes only column 0, Id; NcDataNew
                ' rows therefore need a unique, non-null Id.
                For i% = 0 To objPk.Length - 1
                    objPk(i%) = .Columns(i%)
                Next
                .PrimaryKey = objPk
            End With

            ' This wide table shares several column names with NcDataNew (Id, Machine, Name,
            ' Quantity, several Elec fields, Text07), which matters in Localize, where one grid
            ' header of that name captions both tables alike.
            With Me.Tables.Add("NcDataOrg")
                .Columns.Add(CreateDataColumn("Id", GetType(Integer), Data.MappingType.Attribute, -1))
                .Columns.Add(CreateDataColumn("Filename", GetType(String), Data.MappingType.Attribute, 225))
                .Columns.Add(CreateDataColumn("Adresstext", GetType(String), Data.MappingType.Attribute, 255))
                .Columns.Add(CreateDataColumn("DataArchive", GetType(Int16), Data.MappingType.Attribute, -1))
                .Columns.Add(CreateDataColumn("Author", GetType(String), Data.MappingType.Attribute, 50))
                ' Integer.MaxValue sets a limit no practical string reaches, so DataComment and
                ' the other comment and memo columns accept text of any length.
                .Columns.Add(CreateDataColumn("DataComment", GetType(String), Data.MappingType.Attribute, Integer.MaxValue))
                .Columns.Add(CreateDataColumn("CreateDate", GetType(Date), Data.MappingType.Attribute, -1))
                .Columns.Add(CreateDataColumn("DncDate", GetType(Date), Data.MappingType.Attribute, -1))
                .Columns.Add(CreateDataColumn("DrawingDate", GetType(Date), Data.MappingType.Attribute, -1))
                .Columns.Add(CreateDataColumn("DrawingNumber", GetType(String), Data.MappingType.Attribute, 50))
                .Columns.Add(CreateDataColumn("LastEditDate", GetType(Date), Data.MappingType.Attribute, -1))
                .Columns.Add(CreateDataColumn("Machine", GetType(String), Data.MappingType.Attribute, 100))
                .Columns.Add(CreateDataColumn("MachineSet", GetType(String), Data.MappingType.Attribute, 10))
                .Columns.Add(CreateDataColumn("MachineSetMax", GetType(String), Data.MappingType.Attribute, 10))
                .Columns.Add(CreateDataColumn("Material", GetType(String), Data.MappingType.Attribute, 50))
                .Columns.Add(CreateDataColumn("MaterialFormat", GetType(String), Data.MappingType.Attribute, 50))
                .Columns.Add(CreateDataColumn("MaterialThickness", GetType(Double), Data.MappingType.Attribute, -1))
                .Columns.Add(CreateDataColumn("Name", GetType(String), Data.MappingType.Attribute, 100))
                .Columns.Add(CreateDataColumn("OrderNumber", GetType(String), Data.MappingType.Attribute, 50))
                .Columns.Add(CreateDataColumn("PartNumber", GetType(String), Data.MappingType.Attribute, 50))
                .Columns.Add(CreateDataColumn("Programmer", GetType(String), Data.MappingType.Attribute, 50))
                .Columns.Add(CreateDataColumn("ProgramNumber", GetType(String), Data.MappingType.Attribute, 255))
                .Columns.Add(CreateDataColumn("ProjectName", GetType(String), Data.MappingType.Attribute, 255))
                .Columns.Add(CreateDataColumn("ProjectNumber", GetType(String), Data.MappingType.Attribute, 255))
                .Columns.Add(CreateDataColumn("Quantity", GetType(String), Data.MappingType.Attribute, 10))
                .Columns.Add(CreateDataColumn("Released", GetType(Int16), Data.MappingType.Attribute, -1))
                .Columns.Add(CreateDataColumn("Validuntil", GetType(Date), Data.MappingType.Attribute, -1))
                .Columns.Add(CreateDataColumn("Version", GetType(Int16), Data.MappingType.Attribute, -1))
                .Columns.Add(CreateDataColumn("DataType", GetType(Int16), Data.MappingType.Attribute, -1))
                .Columns.Add(CreateDataColumn("ElecRefFilename", GetType(String), Data.MappingType.Attribute, 225))
                .Columns.Add(CreateDataColumn("ElecPosition", GetType(String), Data.MappingType.Attribute, 50))
                .Columns.Add(CreateDataColumn("ElecDepth", GetType(String), Data.MappingType.Attribute, 50))
                .Columns.Add(CreateDataColumn("ElecId", GetType(String), Data.MappingType.Attribute, 50))
                .Columns.Add(CreateDataColumn("ElecNegOffset", GetType(String), Data.MappingType.Attribute, 50))
                .Columns.Add(CreateDataColumn("ElecMeasuredata", GetType(String), Data.MappingType.Attribute, 255))
                .Columns.Add(CreateDataColumn("ElecDimension", GetType(String), Data.MappingType.Attribute, 50))
                .Columns.Add(CreateDataColumn("ElecHoldername", GetType(String), Data.MappingType.Attribute, 50))
                .Columns.Add(CreateDataColumn("ElecProgram", GetType(String), Data.MappingType.Attribute, 255))
                .Columns.Add(CreateDataColumn("ElecFamily", GetType(String), Data.MappingType.Attribute, 50))
                .Columns.Add(CreateDataColumn("ElecMaterial", GetType(String), Data.MappingType.Attribute, 50))
                .Columns.Add(CreateDataColumn("ElecShape", GetType(String), Data.MappingType.Attribute, 50))
                .Columns.Add(CreateDataColumn("ElecType", GetType(String), Data.MappingType.Attribute, 50))
                .Columns.Add(CreateDataColumn("ElecQuality", GetType(String), Data.MappingType.Attribute, 50))
                .Columns.Add(CreateDataColumn("ElecPriorityPart", GetType(Integer), Data.MappingType.Attribute, -1))
                .Columns.Add(CreateDataColumn("ElecPriority", GetType(Integer), Data.MappingType.Attribute, -1))
                .Columns.Add(CreateDataColumn("ElecVirtualname", GetType(String), Data.MappingType.Attribute, 50))
                .Columns.Add(CreateDataColumn("ElecStartplane", GetType(Double), Data.MappingType.Attribute, -1))
                .Columns.Add(CreateDataColumn("ElecEndplane", GetType(Double), Data.MappingType.Attribute, -1))
                .Columns.Add(CreateDataColumn("ElecStartEndHeight", GetType(Double), Data.MappingType.Attribute, -1))
                .Columns.Add(CreateDataColumn("ElecTranslMode", GetType(String), Data.MappingType.Attribute, 50))
                .Columns.Add(CreateDataColumn("ElecFurtherPos", GetType(String), Data.MappingType.Attribute, Integer.MaxValue))
                .Columns.Add(CreateDataColumn("Text01", GetType(String), Data.MappingType.Attribute, 50))
                .Columns.Add(CreateDataColumn("Text02", GetType(String), Data.MappingType.Attribute, 50))
                .Columns.Add(CreateDataColumn("Text03", GetType(String), Data.MappingType.Attribute, 50))
                .Columns.Add(CreateDataColumn("Text04", GetType(String), Data.MappingType.Attribute, 50))
                .Columns.Add(CreateDataColumn("Text05", GetType(String), Data.MappingType.Attribute, 50))
                .Columns.Add(CreateDataColumn("Text06", GetType(String), Data.MappingType.Attribute, 255))
                .Columns.Add(CreateDataColumn("Text07", GetType(String), Data.MappingType.Attribute, 255))
                .Columns.Add(CreateDataColumn("Text08", GetType(String), Data.MappingType.Attribute, 255))
                .Columns.Add(CreateDataColumn("Text09", GetType(String), Data.MappingType.Attribute, 255))
                .Columns.Add(CreateDataColumn("Text10", GetType(String), Data.MappingType.Attribute, 255))
                .Columns.Add(CreateDataColumn("Long01", GetType(Integer), Data.MappingType.Attribute, -1))
                .Columns.Add(CreateDataColumn("Long02", GetType(Integer), Data.MappingType.Attribute, -1))
                .Columns.Add(CreateDataColumn("Long03", GetType(Integer), Data.MappingType.Attribute, -1))
                .Columns.Add(CreateDataColumn("Long04", GetType(Integer), Data.MappingType.Attribute, -1))
                .Columns.Add(CreateDataColumn("Long05", GetType(Integer), Data.MappingType.Attribute, -1))
                .Columns.Add(CreateDataColumn("Double01", GetType(Double), Data.MappingType.Attribute, -1))
                .Columns.Add(CreateDataColumn("Double02", GetType(Double), Data.MappingType.Attribute, -1))
                .Columns.Add(CreateDataColumn("Double03", GetType(Double), Data.MappingType.Attribute, -1))
                .Columns.Add(CreateDataColumn("Double04", GetType(Double), Data.MappingType.Attribute, -1))
                .Columns.Add(CreateDataColumn("Double05", GetType(Double), Data.MappingType.Attribute, -1))
                .Columns.Add(CreateDataColumn("Date01", GetType(Date), Data.MappingType.Attribute, -1))
                .Columns.Add(CreateDataColumn("Date02", GetType(Date), Data.MappingType.Attribute, -1))
                .Columns.Add(CreateDataColumn("Date03", GetType(Date), Data.MappingType.Attribute, -1))
                .Columns.Add(CreateDataColumn("Date04", GetType(Date), Data.MappingType.Attribute, -1))
                .Columns.Add(CreateDataColumn("Date05", GetType(Date), Data.MappingType.Attribute, -1))
                .Columns.Add(CreateDataColumn("Integer01", GetType(Int16), Data.MappingType.Attribute, -1))
                .Columns.Add(CreateDataColumn("Integer02", GetType(Int16), Data.MappingType.Attribute, -1))
                .Columns.Add(CreateDataColumn("Integer03", GetType(Int16), Data.MappingType.Attribute, -1))
                .Columns.Add(CreateDataColumn("Integer04", GetType(Int16), Data.MappingType.Attribute, -1))
                .Columns.Add(CreateDataColumn("Integer05", GetType(Int16), Data.MappingType.Attribute, -1))
                .Columns.Add(CreateDataColumn("Memo01", GetType(String), Data.MappingType.Attribute, Integer.MaxValue))
                .Columns.Add(CreateDataColumn("Memo02", GetType(String), Data.MappingType.Attribute, Integer.MaxValue))
                .Columns.Add(CreateDataColumn("Memo03", GetType(String), Data.MappingType.Attribute, Integer.MaxValue))
                .Columns.Add(CreateDataColumn("Memo04", GetType(String), Data.MappingType.Attribute, Integer.MaxValue))
                .Columns.Add(CreateDataColumn("Memo05", GetType(String), Data.MappingType.Attribute, Integer.MaxValue))
                ' NestMode holds at most one character; assigning a longer string to a row raises
                ' an exception from the DataColumn length check.
                .Columns.Add(CreateDataColumn("NestMode", GetType(String), Data.MappingType.Attribute, 1))
                .Columns.Add(CreateDataColumn("NestRotation", GetType(Int16), Data.MappingType.Attribute, -1))
                .Columns.Add(CreateDataColumn("NestOffset", GetType(Double), Data.MappingType.Attribute, -1))
                .Columns.Add(CreateDataColumn("NestPartdistance", GetType(Double), Data.MappingType.Attribute, -1))
                .Columns.Add(CreateDataColumn("NestComment", GetType(String), Data.MappingType.Attribute, Integer.MaxValue))
                .Columns.Add(CreateDataColumn("NestStatus", GetType(Int16), Data.MappingType.Attribute, -1))
                .Columns.Add(CreateDataColumn("NestShtType", GetType(Int16), Data.MappingType.Attribute, -1))
                .Columns.Add(CreateDataColumn("NestShtCount", GetType(Integer), Data.MappingType.Attribute, -1))
                .Columns.Add(CreateDataColumn("NestPrgCount", GetType(Integer), Data.MappingType.Attribute, -1))
                .Columns.Add(CreateDataColumn("NestPrgProCount", GetType(Integer), Data.MappingType.Attribute, -1))

                ' Defaults take effect when a row is created with NewRow, so these numeric columns
                ' start at 0 instead of DBNull; the Integer literal 0 is converted to each
                ' column's type, for example Int16 for Released or Double for NestOffset. The
                ' date, string and memo columns, and all NcDataNew columns, keep DBNull as their
                ' default.
                .Columns("DataArchive").DefaultValue = 0
                .Columns("Released").DefaultValue = 0
                .Columns("DataType").DefaultValue = 0
                .Columns("ElecStartplane").DefaultValue = 0
                .Columns("ElecEndplane").DefaultValue = 0
                .Columns("ElecStartEndHeight").DefaultValue = 0
                .Columns("Long01").DefaultValue = 0
                .Columns("Long02").DefaultValue = 0
                .Columns("Long03").DefaultValue = 0
                .Columns("Long04").DefaultValue = 0
                .Columns("Long05").DefaultValue = 0
                .Columns("Double01").DefaultValue = 0
                .Columns("Double02").DefaultValue = 0
                .Columns("Double03").DefaultValue = 0
                .Columns("Double04").DefaultValue = 0
                .Columns("Double05").DefaultValue = 0
                .Columns("Integer01").DefaultValue = 0
                .Columns("Integer02").DefaultValue = 0
                .Columns("Integer03").DefaultValue = 0
                .Columns("Integer04").DefaultValue = 0
                .Columns("Integer05").DefaultValue = 0
                .Columns("NestRotation").DefaultValue = 0
                .Columns("NestOffset").DefaultValue = 0
                .Columns("NestPartdistance").DefaultValue = 0
                .Columns("NestStatus").DefaultValue = 0
                .Columns("NestShtType").DefaultValue = 0
                .Columns("NestShtCount").DefaultValue = 0
                .Columns("NestPrgCount").DefaultValue = 0
                .Columns("NestPrgProCount").DefaultValue = 0

                'primary key
                Dim objPk(1) As DataColumn
                ' The array has length two, so columns 0 and 1 form the key, Id and Filename; one
                ' Id may appear on several NcDataOrg rows as long as Filename differs, e.g. Id 5
                ' with a.nc and Id 5 with b.nc, and neither key column may be null.
                For i% = 0 To objPk.Length - 1
                    objPk(i%) = .Columns(i%)
                Next
                .PrimaryKey = objPk
            End With

            'relation
            Dim obPrimary(0) As DataColumn
            ' One column on each side, because the relation links NcDataNew.Id to NcDataOrg.Id
            ' only.
            Dim obForeign(0) As DataColumn
            Dim strRelationName As String

            Dim strPrimaryTable As String = "NcDataNew"
            Dim strForeignTable As String = "NcDataOrg"

            'relation
            strRelationName = String.Format("FK_{1}_{0}", strPrimaryTable, strForeignTable)
            With Me.Tables(strPrimaryTable)
                obPrimary(0) = .Columns("Id")
            End With
            With Me.Tables(strForeignTable)
                obForeign(0) = .Columns("Id")
            End With
            ' Adding the relation also creates a unique constraint on NcDataNew.Id and a foreign
            ' key constraint on NcDataOrg.Id. While constraints are enforced, an NcDataOrg row can
            ' only be added once an NcDataNew row with the same Id exists, so NcDataNew must be
            ' filled first. Under the default rules, deleting or changing a parent Id cascades to
            ' its NcDataOrg rows.
            Me.Relations.Add(strRelationName, obPrimary, obForeign)
        Catch ex As Exception
            ' The full exception text, stack trace included, goes to the user; the caller gets no
            ' error and continues with the partly built set.
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Mapping a column as Attribute makes it an XML attribute rather than a child element when the
    ''' DataSet is written as XML; MaxLength is applied exactly as given, which is why callers pass
    ''' -1 for non-string types.
    ''' </summary>
    Private Function CreateDataColumn(ByVal columnName As String, ByVal dataType As Type, ByVal type As Data.MappingType, ByVal maxLength As Integer) As DataColumn
        Dim column As New DataColumn(columnName, dataType)
        column.ColumnMapping = type
        column.MaxLength = maxLength
        Return column
    End Function

    ''' <summary>
    ''' Same as the overload above but leaves MaxLength at the DataColumn default of -1.
    ''' </summary>
    Private Function CreateDataColumn(ByVal columnName As String, ByVal dataType As Type, ByVal type As Data.MappingType) As DataColumn
        Dim column As New DataColumn(columnName, dataType)
        column.ColumnMapping = type
        Return column
    End Function

    ''' <summary>
    ''' Only a band whose Key is exactly NcData is used; if the grid has no such band, captions stay
    ''' unchanged. Columns of both tables are captioned in one pass: each takes the band header of
    ''' the same name if there is one, otherwise a resource string looked up by a key built from the
    ''' DataSet, table and column names, with the column name passed as the second argument.
    ''' </summary>
    Public Sub Localize(ByRef ug As Infragistics.Win.UltraWinGrid.UltraGrid)
        Try
            'columns
            For Each bnd As Infragistics.Win.UltraWinGrid.UltraGridBand In ug.DisplayLayout.Bands
                If bnd.Key = "NcData" Then
                    'datatables
                    For Each dt As DataTable In Me.Tables
                        'columns
                        For Each col As DataColumn In dt.Columns
                            ' Matching is by column name only, so shared names such as Machine or
                            ' Name receive the same header text in NcDataNew and NcDataOrg.
                            If bnd.Columns.Exists(col.ColumnName) Then
                                col.Caption = bnd.Columns(col.ColumnName).Header.Caption
                            Else
                                ' Example: NcDataOrg.Author with no grid column of that name is
                                ' looked up as DataSet_OPL_Table_NcDataOrg_Column_Author_Caption.
                                col.Caption = clsGlobal.RmI.GetString(String.Format("DataSet_{0}_Table_{1}_Column_{2}_Caption", Me.DataSetName, dt.TableName, col.ColumnName), col.ColumnName)
                            End If
                        Next col
                    Next dt
                End If
            Next bnd
        Catch ex As Exception
            ' An exception stops captioning partway; columns already processed keep their new
            ' captions and the rest keep their old ones.
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
End Class
