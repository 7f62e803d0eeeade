Imports Microsoft.Data.ConnectionUI

Namespace Microsoft.Data.ConnectionUI
Public Class OMDPConnectionProperties
    Inherits AdoDotNetConnectionProperties

    ''' <summary>
    ''' Oracle error number that Test reports as a database needing an upgrade; any other Oracle
    ''' error is rethrown unchanged.
    ''' </summary>
    Private Const m_intDatabaseFileNeedsUpgrading As Integer = 25138

#Region "Construction"
    ''' <summary>
    ''' Initializes a new instance of the <see cref="OMDPConnectionProperties"/> class.
    ''' </summary>
    Public Sub New()
        MyBase.New("Oracle.ManagedDataAccess.Client")
    End Sub
#End Region

    ''' <summary>
    ''' Resets the data source, data provider, and connection string
    ''' information maintained by the current connection properties
    ''' object and restores its default state.
    ''' </summary>
    Public Overrides Sub Reset()
        MyBase.Reset()
    End Sub

    Public Overrides ReadOnly Property IsComplete() As Boolean
        Get
            ' A missing value, or one that is not a string, counts as incomplete; no other setting
            ' is checked.
            If String.IsNullOrEmpty(TryCast(Me("Data Source"), String)) Then
                Return False
            End If

            Return True
        End Get
    End Property

    ''' <summary>
    ''' Builds the connection string for testing the connection
    ''' </summary>
    Protected Overrides Function ToTestString() As String
        ' Disable connection pooling for the test connection
        Dim enabledPooling As Boolean = CBool(ConnectionStringBuilder("Pooling"))
        ' True when Pooling was not set explicitly. In that case the key is removed again below,
        ' so the stored settings gain no Pooling entry from building the test string.
        Dim settingPoolingExists As Boolean = Not ConnectionStringBuilder.ShouldSerialize("Pooling")

        ConnectionStringBuilder("Pooling") = False
        Dim testconnectionstring As String = ConnectionStringBuilder.ConnectionString

        ' Restore connection pooling for the current connection object
        ConnectionStringBuilder("Pooling") = enabledPooling
        If settingPoolingExists = True Then
            ConnectionStringBuilder.Remove("Pooling")
        End If

        Return testconnectionstring
    End Function

    ''' <summary>
    ''' Tests the connection
    ''' </summary>
    Public Overrides Sub Test()
        Dim testString As String = ToTestString()

        Using connection As New Oracle.ManagedDataAccess.Client.OracleConnection()
            Try
                connection.ConnectionString = testString
                connection.Open()

            Catch ex As Oracle.ManagedDataAccess.Client.OracleException
                If ex.Number = m_intDatabaseFileNeedsUpgrading Then
                    Throw New InvalidOperationException(My.Resources.OMDPConnectionProperties_FileNeedsUpgrading)
                Else
                    Throw
                End If
            End Try
        End Using
    End Sub

End Class
End Namespace
