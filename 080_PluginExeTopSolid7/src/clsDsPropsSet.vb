Imports System.Data
Imports System.Runtime.Serialization
''' <summary>
''' Classe du dataset permettant d'avoir les propriétés des documents/projets en ligne / general
''' </summary>
''' <remarks></remarks>
<Serializable()> _
Public Class clsDsPropsSet
    Inherits DataSet
    ''' <summary>
    ''' Needed for deserialization. It does not call Initialize, so the schema comes from the
    ''' serialized data.
    ''' </summary>
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub
    <Security.Permissions.SecurityPermission(Security.Permissions.SecurityAction.Demand, SerializationFormatter:=True)> _
    Public Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.GetObjectData(info, context)

    End Sub
    ''' <summary>
    ''' constructeur
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        Call Me.Initialize()
    End Sub
    ''' <summary>
    ''' initialisation du dataset
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Initialize()
        Try
            With Me
                ' This name is the XML root element and is part of every caption resource key
                ' built in Localize, so renaming it changes both.
                .DataSetName = "DocumentElement"

                With .Tables.Add("PropsSet")
                    'localisation du dataset (4) : Intitulés des colonnes
                    .Columns.Add(Me.CreateDataColumn("Name", GetType(String), MappingType.Element))
                    .Columns.Add(Me.CreateDataColumn("Table", GetType(String), MappingType.Element))
                    .Columns.Add(Me.CreateDataColumn("Caption", GetType(String), MappingType.Element))
                    .Columns.Add(Me.CreateDataColumn("Datatype", GetType(String), MappingType.Element))
                    .Columns.Add(Me.CreateDataColumn("TsUserPropCreate", GetType(Boolean), MappingType.Element))
                    .Columns.Add(Me.CreateDataColumn("TsUserPropExists", GetType(Boolean), MappingType.Element))
                    .Columns.Add(Me.CreateDataColumn("TsPrjParaName", GetType(String), MappingType.Element))
                    .Columns.Add(Me.CreateDataColumn("TsDocParaName", GetType(String), MappingType.Element))

                 
                    ' New rows get False instead of DBNull in the two Boolean columns.
                    .Columns("TsUserPropCreate").DefaultValue = False
                    .Columns("TsUserPropExists").DefaultValue = False

                    ' The array has upper bound 0, so the primary key is only the first column
                    ' added, Name. Reordering the Columns.Add calls changes the key. Adding a row
                    ' whose Name is null or already present throws a ConstraintException.
                    Dim primaryKeyColumns(0) As DataColumn
                    Dim i As Integer
                    For i = 0 To primaryKeyColumns.Length - 1
                        primaryKeyColumns(i) = .Columns(i)
                    Next
                    .PrimaryKey = primaryKeyColumns
                End With


            End With
        Catch ex As Exception
            ' The error is shown but not rethrown, so the dataset can be left with a partial
            ' schema.
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Création d'une colonne avec longueur
    ''' </summary>
    ''' <param name="columnName">Nom de la colonne</param>
    ''' <param name="dataType">type de la valeur</param>
    ''' <param name="type">mapping de la colonne</param>
    ''' <param name="maxLength">longueur max du champs</param>
    ''' <returns>DataColumn</returns>
    ''' <remarks></remarks>
    Private Function CreateDataColumn(ByVal columnName As String, ByVal dataType As Type, ByVal type As MappingType, ByVal maxLength As Integer) As DataColumn
            Dim column As New DataColumn(columnName, dataType)
            With column

                .ColumnMapping = type
                .MaxLength = maxLength
            End With
            Return column
        End Function
    ''' <summary>
    ''' création d'une colonne 
    ''' </summary>
    ''' <param name="columnName">nom de la colonne</param>
    ''' <param name="dataType">type de la donnée</param>
    ''' <param name="type">mapping de la colonne</param>
    ''' <returns>DataColumn</returns>
    ''' <remarks></remarks>
    Private Function CreateDataColumn(ByVal columnName As String, ByVal dataType As Type, ByVal type As MappingType) As DataColumn
            Dim column As New DataColumn(columnName, dataType)
            column.ColumnMapping = type
            Return column
        End Function

    ''' <summary>
    ''' Localisation du dataset
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Localize()
        Try
            With Me
                'localisation du dataset (3) : Caption des colonnes
                Dim tableDT As DataTable
                Dim columnDC As DataColumn
                ' Covers every table in the dataset, so a table added later gets captions without
                ' changes here.
                For Each tableDT In .Tables
                    For Each columnDC In tableDT.Columns
                        ' Example key for column Caption:
                        ' DataSet_DocumentElement_Table_PropsSet_Column_Caption_Caption. The
                        ' column name is passed as the second argument.
                        columnDC.Caption = clsGlobal.RmI.GetString(String.Format("DataSet_{0}_Table_{1}_Column_{2}_Caption", .DataSetName, tableDT.TableName, columnDC.ColumnName), columnDC.ColumnName)
                    Next
                Next

            End With

        Catch ex As Exception

            MsgBox(ex.ToString, MsgBoxStyle.Critical)


        End Try
    End Sub
End Class
