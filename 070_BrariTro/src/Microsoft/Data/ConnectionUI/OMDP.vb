Imports Microsoft.Data.ConnectionUI

Namespace Microsoft.Data.ConnectionUI
Public Class OMDP
    Private Shared _OMDPDataSource As DataSource
    Private Shared _OMDPDataProvider As DataProvider

    ''' <summary>
    ''' Gets a <see cref="DataSource"/> object which represents
    ''' an Oracle database accessed through the managed ODP.NET driver.
    ''' </summary>
    Public Shared ReadOnly Property OMDPDataSource() As DataSource
        Get
            If _OMDPDataSource Is Nothing Then
                ' The field is set before the provider is added, so the provider getter, which
                ' reads this source's name, finds the source already built.
                _OMDPDataSource = New DataSource("OMDPClient", "Oracle-Datenbank (ODP.NET, Managed Driver)")
                _OMDPDataSource.Providers.Add(OMDPDataProvider)
            End If
            Return _OMDPDataSource
        End Get
    End Property

    ''' <summary>
    ''' Gets a <see cref="DataProvider"/> object which represents
    ''' the managed ODP.NET data provider for Oracle and is associated
    ''' with the Oracle database data source.
    ''' </summary>
    Public Shared ReadOnly Property OMDPDataProvider() As DataProvider
        Get
            If _OMDPDataProvider Is Nothing Then
                Dim descriptions As New Dictionary(Of String, String)()
                ' Descriptions are keyed by data source name, so this text belongs to the Oracle
                ' source.
                descriptions.Add(OMDPDataSource.Name, My.Resources.DataProvider_SqlEverywhere_Description)

                Dim uiControlTypes As New Dictionary(Of String, Type)()
                uiControlTypes.Add(String.Empty, GetType(OMDPConnectionUIControl))

                ' This invariant name must match the one passed by OMDPConnectionProperties, so
                ' both resolve the same registered provider factory.
                _OMDPDataProvider = New DataProvider("Oracle.ManagedDataAccess.Client", My.Resources.DataProvider_SqlEverywhere, "OMDPClient", My.Resources.DataProvider_SqlEverywhere_Description, GetType(Oracle.ManagedDataAccess.Client.OracleConnection), descriptions, uiControlTypes, GetType(OMDPConnectionProperties))
            End If
            Return _OMDPDataProvider
        End Get
    End Property
End Class
End Namespace
