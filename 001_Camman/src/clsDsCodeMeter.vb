' Builds a one-table DataSet named cm that lists the licenses found by three license managers. The
' constructor only creates the Licenses table and its 18 columns. Fill clears the table, asks each
' manager for the two product codes and turns every license into one row of display text and raw
' counters. Localize replaces column captions with resource strings. Fill adds rows as positional
' arrays, so the column order in Initialize and the value order in Fill must match. Errors end in
' a message box instead of an exception.
Imports Camman.LicenseManager
Imports MelneNor

<Serializable()> _
Public Class clsDsCodeMeter
    Inherits DataSet

    ''' <summary>
    ''' The runtime uses this constructor when deserializing. The base constructor restores the
    ''' tables from the serialized data, so Initialize is not called here.
    ''' </summary>
    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub
    <System.Security.Permissions.SecurityPermission(System.Security.Permissions.SecurityAction.Demand, SerializationFormatter:=True)> _
    Public Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.GetObjectData(info, context)
    End Sub

    Public Sub New()
        MyBase.New()
        Call Initialize()
    End Sub

    ''' <summary>
    ''' Defines the schema. A failure part way through is caught below, so the constructor still
    ''' returns, holding whatever was added before the error.
    ''' </summary>
    Private Sub Initialize()
        Try
            Me.DataSetName = "cm"

            '--- Tabellen ---
            With Me.Tables.Add("Licenses")

                '--- Spalten ---
                .Columns.Add(CreateDataColumn("Id", GetType(System.String), System.Data.MappingType.Element))
                ' Element mapping makes WriteXml write each value as a child element of the row.
                ' The order of these columns is the order of the object array in Fill, so moving
                ' or inserting a column here means changing that array too.
                .Columns.Add(CreateDataColumn("Servername", GetType(System.String), System.Data.MappingType.Element))
                .Columns.Add(CreateDataColumn("CmContainer", GetType(System.String), System.Data.MappingType.Element))
                .Columns.Add(CreateDataColumn("FirmCode", GetType(System.UInt32), System.Data.MappingType.Element))
                .Columns.Add(CreateDataColumn("ProductCode", GetType(System.UInt32), System.Data.MappingType.Element))
                .Columns.Add(CreateDataColumn("LicenseQuantity", GetType(System.String), System.Data.MappingType.Element))
                .Columns.Add(CreateDataColumn("ExpirationTime", GetType(System.String), System.Data.MappingType.Element))
                .Columns.Add(CreateDataColumn("LicenseBorrowType", GetType(System.String), System.Data.MappingType.Element))
                .Columns.Add(CreateDataColumn("TotalLicenses", GetType(System.UInt32), System.Data.MappingType.Element))
                .Columns.Add(CreateDataColumn("BorrowedLicenses", GetType(System.UInt32), System.Data.MappingType.Element))
                .Columns.Add(CreateDataColumn("AvailableLicenses", GetType(System.UInt32), System.Data.MappingType.Element))
                .Columns.Add(CreateDataColumn("UsedLicenses", GetType(System.UInt32), System.Data.MappingType.Element))
                .Columns.Add(CreateDataColumn("Users", GetType(System.String), System.Data.MappingType.Element))
                .Columns.Add(CreateDataColumn("IsExpired", GetType(System.Boolean), System.Data.MappingType.Element))
                .Columns.Add(CreateDataColumn("HasRequiredVersion", GetType(System.Boolean), System.Data.MappingType.Element))
                .Columns.Add(CreateDataColumn("FeatureMap", GetType(System.UInt32), System.Data.MappingType.Element))
                .Columns.Add(CreateDataColumn("FeatureCode", GetType(System.UInt32), System.Data.MappingType.Element))
                .Columns.Add(CreateDataColumn("HasFeatureCode", GetType(System.Boolean), System.Data.MappingType.Element))

                '--- Primary Key ---
                Dim columnsPk(0) As DataColumn
                ' columnsPk(0) declares a one-element array (upper bound 0), so the loop runs once
                ' and Id alone is the key.
                For i As Integer = 0 To columnsPk.Length - 1
                    columnsPk(i) = .Columns(i)
                Next
                .PrimaryKey = columnsPk
            End With

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Function CreateDataColumn(ByVal columnName As String, ByVal dataType As System.Type, ByVal type As System.Data.MappingType) As System.Data.DataColumn
        Dim myDataColumn As New DataColumn(columnName, dataType)
        myDataColumn.ColumnMapping = type
        Return myDataColumn
    End Function

    Public Sub Fill()
        Try
            ' Leaves an empty table with no pending changes before refilling, so repeated calls
            ' never pile up rows.
            Clear()
            AcceptChanges()

            Dim dirApp As String = EvteVik.EvteVik.ComDocsAppDir()
            Dim strExpired As String = "- expired -"
            Dim strNone As String = "-"
            Dim strLocal As String = "- local -"
            Dim strServername As String = strLocal

            Dim lstProductCodes As List(Of UInt32) = New List(Of UInt32)({clsCodeMeter._ProductCodeCam, clsCodeMeter._ProductCodeNst})
            ' The three managers differ only in firm code and share the directory from
            ' EvteVik.ComDocsAppDir. Their results are appended in order: _FirmCode,
            ' _FirmCodeUniversal, then _FirmCodeVirtual.
            Dim mgrAutodeskClient As WibuLicenseManager = New WibuLicenseManager(clsCodeMeter._FirmCode, dirApp)
            Dim mgrAutodeskServer As WibuLicenseManager = New WibuLicenseManager(clsCodeMeter._FirmCodeUniversal, dirApp)
            Dim mgrLorvotroVirtual As WibuLicenseManager = New WibuLicenseManager(clsCodeMeter._FirmCodeVirtual, dirApp)

            Dim lstLicenseEntries As List(Of CmLicense) = New List(Of CmLicense)
            lstLicenseEntries.AddRange(mgrAutodeskClient.ListAllLicenses(True, True, Nothing, lstProductCodes))
            lstLicenseEntries.AddRange(mgrAutodeskServer.ListAllLicenses(True, True, Nothing, lstProductCodes))
            lstLicenseEntries.AddRange(mgrLorvotroVirtual.ListAllLicenses(True, True, Nothing, lstProductCodes))

            For Each lic As CmLicense In lstLicenseEntries
                Dim expirationdate As String = strNone
                ' With no expiration time the text stays "-". An expired license shows "- expired
                ' -". Otherwise the time goes through ToLocalTime and is shown as the culture's
                ' short date plus long time.
                If Not (lic.EffectiveExpirationTime Is Nothing) Then
                    If lic.IsExpired Then
                        expirationdate = strExpired
                    Else
                        expirationdate = lic.EffectiveExpirationTime.ToDateTime.ToLocalTime.ToShortDateString() & " " & lic.EffectiveExpirationTime.ToDateTime.ToLocalTime.ToLongTimeString()
                    End If
                End If

                ' This string becomes the Id key: text Lic with firm code 10 and product code 2
                ' gives "Lic (10:2)". A second entry with the same three values makes Rows.Add
                ' throw, and the catch then ends the fill with the earlier rows left uncommitted.
                Dim licensename As String = String.Format("{0} ({1}:{2})", lic.Text, lic.FirmCode, lic.ProductCode)

                Dim lbt As String = "Standard License"

                Select Case lic.LicenseBorrowType
                    Case CmLicenseBorrowType.BorrowClient
                        lbt = "Borrow Client"
                    Case CmLicenseBorrowType.BorrowServer
                        lbt = "Borrow Server"
                End Select

                Dim svr As String = strServername
                ' Shows "- local -" unless the container's server is remote, in which case its IP
                ' address is shown.
                If lic.CmContainer.Server.IsRemote Then
                    svr = lic.CmContainer.Server.IpAddress
                End If

                ' True only when every bit of _FeatureCode is set in FeatureMap. With a code of 4,
                ' a map of 6 gives 6 And 4 = 4, so True. With a code of 5, a map of 4 gives 4, not
                ' 5, so False.
                Dim blnHasFeatureCode As Boolean = ((lic.FeatureMap And clsCodeMeter._FeatureCode) = clsCodeMeter._FeatureCode)

                Tables(0).Rows.Add(New Object() {licensename, svr, lic.CmContainer.ToString(), lic.FirmCode, lic.ProductCode, lic.LicenseQuantity,
                                                 expirationdate, lbt, lic.TotalLicenses, lic.BorrowedLicenses, lic.AvailableLicenses, lic.UsedLicenses, lic.Users, lic.IsExpired,
                                                 lic.CmContainer.HasRequiredVersion, lic.FeatureMap, clsCodeMeter._FeatureCode, blnHasFeatureCode})
            Next
            ' Commits the new rows as Unchanged, so RowState and GetChanges do not report them as
            ' additions.
            AcceptChanges()

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Builds each caption's resource key from the dataset, table and column names, such as
    ''' DataSet_cm_Table_Licenses_Column_Id_Caption, and passes the column name as the second
    ''' argument. Column names stay the same, so Fill still works after localizing.
    ''' </summary>
    Public Sub Localize()
        Try
            For Each dt As DataTable In Tables
                For Each c As DataColumn In dt.Columns
                    c.Caption = clsGlobal.Rm.GetString(String.Format("DataSet_{0}_Table_{1}_Column_{2}_Caption", DataSetName, dt.TableName, c.ColumnName), c.ColumnName)
                Next
            Next
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

End Class
