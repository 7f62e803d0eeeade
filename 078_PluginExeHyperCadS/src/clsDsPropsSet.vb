' Defines a DataSet whose standard constructor builds one keyed table, PropsSet, with six columns
' describing properties. The serialization constructor and GetObjectData only hand off to DataSet,
' so a deserialized set takes its schema from the stream instead of from Initialize. Localize can
' then be called on either kind to fill every column caption from clsGlobal.RmI, which must
' already be set up.
Imports System
Imports System.Data

<Serializable()> _
Public Class clsDsPropsSet
  Inherits DataSet

#Region " Constructors "
  ''  -> Serialization constructor
  Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, _
                    ByVal context As System.Runtime.Serialization.StreamingContext)
    ' Initialize is not called here, so the tables and rows come from the serialized data.
    MyBase.New(info, context)
  End Sub

  ''  -> Standard constructor
  Public Sub New()
    MyBase.new()
    Initialize()
  End Sub
#End Region

#Region " Serialization "
  <System.Security.Permissions.SecurityPermission(System.Security.Permissions.SecurityAction.Demand, SerializationFormatter:=True)> _
  Public Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, _
                                     ByVal context As System.Runtime.Serialization.StreamingContext)
    MyBase.GetObjectData(info, context)
  End Sub
#End Region

#Region " Initialization "
  ''' <summary>
  ''' Initializes this DataSet
  ''' </summary>
  Private Sub Initialize()
    Try
      With Me
        ' DataSetName becomes the XML root element name when the set is written with WriteXml, and
        ' it is also part of each resource key built in Localize.
        .DataSetName = "DocumentElement"

        With .Tables.Add("PropsSet")
          .Columns.Add(CreateDataColumn("Name", GetType([String]), MappingType.Element))
          .Columns.Add(CreateDataColumn("Table", GetType([String]), MappingType.Element))
          .Columns.Add(CreateDataColumn("Caption", GetType([String]), MappingType.Element))
          .Columns.Add(CreateDataColumn("Datatype", GetType([String]), MappingType.Element))
          .Columns.Add(CreateDataColumn("hmTagCreate", GetType([Boolean]), MappingType.Element))
          .Columns.Add(CreateDataColumn("hmTag", GetType([String]), MappingType.Element))
          ' New rows get False here instead of DBNull when hmTagCreate is not given.
          .Columns("hmTagCreate").DefaultValue = False
          'Add Primary Key
          Dim aryColumns(0) As DataColumn
          For intLoop As Integer = 0 To aryColumns.Length - 1
            aryColumns(intLoop) = .Columns(intLoop)
          Next
          .PrimaryKey = aryColumns
        End With

      End With
    Catch ex As Exception
      ' A failure shows the exception and leaves the set with whatever schema was added before it.
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub
  Private Function CreateDataColumn(ByVal columnName As String, _
              ByVal dataType As System.Type, _
              ByVal type As MappingType, _
              ByVal maxLength As Integer) As DataColumn
    Dim dCol As New DataColumn(columnName, dataType)
    dCol.ColumnMapping = type
    dCol.MaxLength = maxLength
    Return dCol
  End Function
  Private Function CreateDataColumn(ByVal columnName As String, _
              ByVal dataType As System.Type, _
              ByVal type As MappingType) As DataColumn
    Dim dCol As New DataColumn(columnName, dataType)
    dCol.ColumnMapping = type
    Return dCol
  End Function
#End Region

#Region "Localization"
  ''' <summary>
  ''' Localize this DataSet and set the table and column captions
  ''' </summary>
  Public Sub Localize()
    Try
      For Each dt As DataTable In Me.Tables
        For Each dc As DataColumn In dt.Columns
          ' For example, the Caption column is looked up under
          ' DataSet_DocumentElement_Table_PropsSet_Column_Caption_Caption, with the column name
          ' passed as the second argument.
          dc.Caption = clsGlobal.RmI.GetString(String.Format("DataSet_{0}_Table_{1}_Column_{2}_Caption", _
                           Me.DataSetName, dt.TableName, dc.ColumnName), dc.ColumnName)
        Next
      Next
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub
#End Region

End Class
