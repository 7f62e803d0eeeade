' Two DataSet types: one keeps a catalog of plugin assemblies, and one defines an empty
' three-level filter schema. Each builds its tables in the parameterless constructor through
' Initialize, so DataLoad and Localize rely on that schema already being present.
' clsDsPlugins.DataLoad first reads rows from an XML file, then rebuilds a scratch table by
' loading each Plugin*.dll in the application directory, and finally reconciles the two by Path
' and Key. Localize sets column captions from resource strings built from the data set, table and
' column names. Any exception is shown in a message box and not rethrown, so callers cannot tell
' that a step failed.
Option Strict Off
Option Explicit On

<Serializable()> Public Class clsDsPlugins
    Inherits DataSet

#Region " Serialisierung "

    ''' <summary>
    ''' Deserialization constructor: Initialize is not called here, so the tables come only from the
    ''' serialized data.
    ''' </summary>
    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub

    ''' <summary>
    ''' Delegates to the base class; the attribute demands serialization-formatter permission from
    ''' callers.
    ''' </summary>
    <Security.Permissions.SecurityPermission(Security.Permissions.SecurityAction.Demand, SerializationFormatter:=True)> _
    Public Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.GetObjectData(info, context)
    End Sub

#End Region

#Region " Klassen-Lokale Deklarationen "
#End Region

#Region " Konstruktors / Destruktors "

    Public Sub New()

      Initialize()

    End Sub

#End Region

#Region " Klassen Konstanten "
#End Region

#Region " Klassen-Interne Variablen, Eigenschaften & Klassen "
#End Region

#Region " Initialize / Dispose "

    ''' <summary>
    ''' Builds the single "Plugin" table with seven element-mapped columns in a fixed order, which
    ''' DataLoad's positional Rows.Add calls depend on. If a step throws, the schema stays partly
    ''' built.
    ''' </summary>
    Private Sub Initialize()
      Try
        DataSetName = "Plugins"

        Dim ptable As DataTable = Tables.Add("Plugin")
        ptable.Columns.Add(CreateDataColumn("Key", GetType(System.String), MappingType.Element))
        ptable.Columns.Add(CreateDataColumn("Path", GetType(System.String), MappingType.Element))
        ptable.Columns.Add(CreateDataColumn("Caption", GetType(System.String), MappingType.Element))
        ' Newly discovered plugins are added with Show = 0.
        ptable.Columns.Add(CreateDataColumn("Show", GetType(System.Int16), MappingType.Element))
        ptable.Columns.Add(CreateDataColumn("Extensions", GetType(String), MappingType.Element))
        ' Holds the bytes produced by clsImage.BitmapToByteArray from a plugin icon or image.
        ptable.Columns.Add(CreateDataColumn("Image", GetType(Byte()), MappingType.Element))
        ptable.Columns.Add(CreateDataColumn("Parameter", GetType(String), MappingType.Element))

        ' The array has one element, so the loop selects only column 0 and Key becomes the primary
        ' key; Rows.Find and Merge in DataLoad match on it, and a duplicate Key throws.
        Dim keys(0) As DataColumn
        For i As Integer = 0 To keys.Length - 1 Step 1
          keys(i) = ptable.Columns(i)
        Next
        ptable.PrimaryKey = keys

        ptable = Nothing
      Catch ex As Exception
        MsgBox(ex.ToString, MsgBoxStyle.Critical)
      End Try
    End Sub

    Private Function CreateDataColumn(ByVal columnName As String, ByVal dataType As Type, ByVal type As System.Data.MappingType) As DataColumn
      Return New DataColumn(columnName, dataType) With {.ColumnMapping = type}

    End Function

#End Region

#Region " properties "
#End Region

    ''' <summary>
    ''' Clears the set, reads the saved catalog, scans the plugin assemblies into a scratch table,
    ''' drops saved rows whose file is gone, fills missing captions, then merges the scan in. An
    ''' exception at any point skips every later step.
    ''' </summary>
    Public Sub DataLoad()
      Try
        Clear()

        Dim filename As String = clsGlobal.GetFilePlugins
        If IO.File.Exists(filename) Then
          ReadXml(filename)
        End If

        ' Clone copies the schema, including the Key primary key, but no rows.
        Dim temp As DataTable = Tables("Plugin").Clone
        For Each tempfilename As String In IO.Directory.GetFiles(EvteVik.EvteVik.AppDir, "Plugin*.dll")
          ' Assemblies whose name ends in "Iface.dll" are skipped. A name that starts with neither
          ' PluginCtl nor PluginDll is also ignored below.
          If Not tempfilename.EndsWith("Iface.dll", StringComparison.CurrentCultureIgnoreCase) Then
            ' Example: for "PluginCtlFoo.dll", key is "PluginCtlFoo", the Path column gets
            ' "PluginCtlFoo.dll" (file name only, no directory), and the type loaded is
            ' "PluginCtlFoo.Plugin".
            Dim key As String = IO.Path.GetFileNameWithoutExtension(tempfilename)
            Dim filetitle As String = IO.Path.GetFileName(tempfilename)

            If key.StartsWith("PluginCtl", StringComparison.CurrentCultureIgnoreCase) Then
              Dim files As String = String.Format("{0}.dll", key)
              Dim path = IO.Path.Combine(EvteVik.EvteVik.AppDir, files)

              Dim vTypeName As String = String.Format("{0}.Plugin", key)
              ' Loads the assembly and creates its Plugin type by name. If the type is missing or
              ' does not implement the interface, the loop ends at the Catch.
              Dim pluginctl As PluginIface.PluginCtlIface.IPlugin = _
                 CType(Activator.CreateInstanceFrom(path, vTypeName).Unwrap, PluginIface.PluginCtlIface.IPlugin)

              ' Control plugins give one row keyed by the file name; the values follow the column
              ' order, and Parameter is left null.
              temp.Rows.Add(key, _
                                filetitle, _
                                pluginctl.Caption, _
                                0, _
                                pluginctl.Extentions, _
                                clsImage.BitmapToByteArray(pluginctl.Icon.ToBitmap), _
                                System.DBNull.Value)
            ElseIf key.StartsWith("PluginDll", StringComparison.CurrentCultureIgnoreCase) Then
              Dim files As String = String.Format("{0}.dll", key)
              Dim path = IO.Path.Combine(EvteVik.EvteVik.AppDir, files)

              Dim vTypeName As String = String.Format("{0}.Plugin", key)
              Dim plugindll As PluginIface.PluginDllIface.IPlugin = _
                 CType(Activator.CreateInstanceFrom(path, vTypeName).Unwrap, PluginIface.PluginDllIface.IPlugin)

              ' DLL plugins give one row per Parameters entry, keyed by the dictionary key rather
              ' than the file, so several rows can share one Path. Each Hashtable is read for
              ' "par", "ext" and "img". A key already in temp throws a constraint error.
              Dim par As Dictionary(Of String, Collections.Hashtable) = plugindll.Parameters
              For Each setting As KeyValuePair(Of String, Collections.Hashtable) In par
                temp.Rows.Add(setting.Key, _
                              filetitle, _
                              (plugindll.Caption & " " & setting.Value("par")).ToString.Trim, _
                              0, _
                              setting.Value("ext"), _
                              clsImage.BitmapToByteArray(setting.Value("img")), _
                              setting.Value("par"))
              Next
            End If
          End If
        Next

        ' Stale rows are collected first and removed afterwards, because removing from Rows while
        ' enumerating it would break the For Each.
        Dim clist As List(Of DataRow) = New List(Of DataRow)
        For Each arow As DataRow In Tables("Plugin").Rows
          ' Single quotes are doubled for the filter expression, e.g. O'x becomes 'O''x'. A saved
          ' row is kept while any scanned row has the same file name, even if its own Key no
          ' longer exists.
          Dim result() As DataRow = temp.Select(String.Format("Path='{0}'", arow("Path").ToString.Replace("'", "''")))
          If result.Count = 0 Then
            clist.Add(arow)
          End If
        Next

        For Each item As DataRow In clist
          Tables("Plugin").Rows.Remove(item)
        Next

        Tables("Plugin").AcceptChanges()
        ' Saved rows without a caption take the caption of the scanned row with the same Key. Rows
        ' with no scanned match keep a null caption.
        For Each arow As DataRow In Tables("Plugin").Select("Caption Is Null")
          Dim pdatarow As DataRow = temp.Rows.Find(arow("Key"))
          If Not pdatarow Is Nothing Then
            arow("Caption") = pdatarow("Caption")
          End If
        Next

        Tables("Plugin").AcceptChanges()
        ' Scanned rows with new keys are added; rows whose Key already exists are matched through
        ' the primary key instead of being duplicated.
        Tables("Plugin").Merge(temp, True)
        Tables("Plugin").AcceptChanges()

        ' Commits the whole set so all rows end up Unchanged after loading.
        AcceptChanges()

      Catch ex As System.Exception
        MsgBox(ex.ToString, MsgBoxStyle.Critical)
      End Try
    End Sub


    ''' <summary>
    ''' Example resource name: "DataSet_Plugins_Table_Plugin_Column_Caption_Caption"; the column
    ''' name is passed as the second argument.
    ''' </summary>
    Public Sub Localize()
      Try
        For Each atable As DataTable In Tables
          For Each column As DataColumn In atable.Columns
            column.Caption = clsGlobal.Rm.GetString(String.Format("DataSet_{0}_Table_{1}_Column_{2}_Caption", DataSetName, atable.TableName, column.ColumnName), column.ColumnName)
          Next
        Next
      Catch ex As Exception
        MsgBox(ex.ToString, MsgBoxStyle.Critical)
      End Try
    End Sub

End Class

''' <summary>
''' Empty schema for row filters: a RowFilter holds ColumnFilters, each of which holds
''' FilterConditions, linked by nested relations on their leading key columns.
''' </summary>
<Serializable()> Public Class clsDsRowFilter
    Inherits DataSet

#Region " Serialisierung "

    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub

    <Security.Permissions.SecurityPermission(Security.Permissions.SecurityAction.Demand, SerializationFormatter:=True)> _
    Public Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.GetObjectData(info, context)
    End Sub

#End Region

#Region " Klassen-Lokale Deklarationen "
#End Region

#Region " Konstruktors / Destruktors "

    Public Sub New()

        Initialize()

    End Sub

#End Region

#Region " Klassen Konstanten "
#End Region

#Region " Klassen-Interne Variablen, Eigenschaften & Klassen "
#End Region

#Region " Initialize / Dispose "

    ''' <summary>
    ''' Creates three tables whose columns all map to XML attributes. Keys widen by one column per
    ''' level: ID, then (ID, ColumnKey), then (ID, ColumnKey, Parameter).
    ''' </summary>
    Private Sub Initialize()
        Try
            Me.DataSetName = "Filter"

            Dim atable As DataTable = Tables.Add("RowFilter")
            atable.Columns.Add(CreateDataColumn("ID", GetType(System.Guid), MappingType.Attribute))
            atable.Columns.Add(CreateDataColumn("FilterRowR", GetType(String), MappingType.Attribute))
            atable.Columns.Add(CreateDataColumn("FilterSqlR", GetType(String), MappingType.Attribute))
            atable.Columns.Add(CreateDataColumn("FilterDesR", GetType(String), MappingType.Attribute))
            atable.Columns.Add(CreateDataColumn("Date", GetType(DateTime), MappingType.Attribute))

            Dim keys(0) As DataColumn
            For i As Integer = 0 To keys.Length - 1 Step 1
                keys(i) = atable.Columns(i)
            Next
            atable.PrimaryKey = keys

            atable = Nothing

            atable = Tables.Add("ColumnFilter")
            atable.Columns.Add(CreateDataColumn("ID", GetType(System.Guid), MappingType.Attribute))
            atable.Columns.Add(CreateDataColumn("ColumnKey", GetType(String), MappingType.Attribute))
            atable.Columns.Add(CreateDataColumn("LogicalOperator", GetType(Integer), MappingType.Attribute))

            ' Two-column key: within one filter ID, a column key can appear only once.
            Dim fkeys(1) As DataColumn
            For i As Integer = 0 To fkeys.Length - 1 Step 1
                fkeys(i) = atable.Columns(i)
            Next
            atable.PrimaryKey = fkeys

            atable = Nothing

            atable = Tables.Add("FilterCondition")
            atable.Columns.Add(CreateDataColumn("ID", GetType(System.Guid), MappingType.Attribute))
            atable.Columns.Add(CreateDataColumn("ColumnKey", GetType(String), MappingType.Attribute))
            atable.Columns.Add(CreateDataColumn("Parameter", GetType(String), MappingType.Attribute))
            atable.Columns.Add(CreateDataColumn("ComparisionOperator", GetType(Integer), MappingType.Attribute))
            atable.Columns.Add(CreateDataColumn("CompareValue", GetType(String), MappingType.Attribute))

            ' Three-column key: per filter and column, each Parameter appears once.
            Dim fckeys(2) As DataColumn
            For i As Integer = 0 To fckeys.Length - 1 Step 1
                fckeys(i) = atable.Columns(i)
            Next
            atable.PrimaryKey = fckeys

            atable = Nothing

            Dim tTableName As String = "RowFilter"
            Dim tChildTable As String = "ColumnFilter"
            ' Placeholders are swapped, giving "FK_ColumnFilter_RowFilter".
            Dim relName As String = String.Format("FK_{1}_{0}", _
                           tTableName, _
                           tChildTable)
            ' Parent ID is linked to child ID. Nested = True writes ColumnFilter elements inside
            ' their RowFilter in XML, and Relations.Add also creates the parent unique and child
            ' foreign-key constraints.
            Dim newColumns(0) As DataColumn
            With Tables(tTableName)
                newColumns(0) = .Columns(0)
            End With
            Dim childColumns(0) As DataColumn
            With Tables(tChildTable)
                childColumns(0) = .Columns(0)
            End With

            ' Die Tabellen passend machen und Beziehung hinzufügen
            Relations.Add(relName, newColumns, childColumns).Nested = True

            ' Initialisieren der Objekte
            tTableName = "ColumnFilter"
            tChildTable = "FilterCondition"
            ' Gives "FK_FilterCondition_ColumnFilter".
            relName = String.Format("FK_{1}_{0}", _
                           tTableName, _
                           tChildTable)
            ' The composite parent key (ID, ColumnKey) is matched to the child's first two
            ' columns, so a condition needs an existing column filter with the same ID and
            ' ColumnKey.
            Dim newColumns2(1) As DataColumn
            With Tables(tTableName)
                newColumns2(0) = .Columns(0)
                newColumns2(1) = .Columns(1)
            End With
            Dim childColumns2(1) As DataColumn
            With Tables(tChildTable)
                childColumns2(0) = .Columns(0)
                childColumns2(1) = .Columns(1)
            End With

            ' Die Tabellen passend machen und Beziehung hinzufügen
            Relations.Add(relName, newColumns2, childColumns2).Nested = True

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Function CreateDataColumn(ByVal columnName As String, ByVal dataType As Type, ByVal type As System.Data.MappingType) As DataColumn
        Return New DataColumn(columnName, dataType) With {.ColumnMapping = type}
    End Function

    ''' <summary>
    ''' Same as the overload above, but also limits string length through MaxLength.
    ''' </summary>
    Private Function CreateDataColumn(ByVal columnName As String, ByVal dataType As Type, ByVal type As System.Data.MappingType, ByVal maxLength As Int32) As DataColumn
        Return New DataColumn(columnName, dataType) With {.ColumnMapping = type, .MaxLength = maxLength}
    End Function

#End Region

#Region " properties "
#End Region

    ''' <summary>
    ''' Same caption lookup as in clsDsPlugins, with DataSetName "Filter", e.g.
    ''' "DataSet_Filter_Table_RowFilter_Column_ID_Caption".
    ''' </summary>
    Public Sub Localize()
        Try
            For Each atable As DataTable In Tables
                For Each column As DataColumn In atable.Columns
                    column.Caption = clsGlobal.Rm.GetString(String.Format("DataSet_{0}_Table_{1}_Column_{2}_Caption", Me.DataSetName, atable.TableName, column.ColumnName), column.ColumnName)
                Next
            Next
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub


End Class
