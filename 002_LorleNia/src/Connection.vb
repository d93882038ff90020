Imports System.Configuration

''' <summary>
''' Reads connection strings from the application configuration.
''' </summary>
Public Class Connection

    Private ReadOnly _connStr As String
    Private _ConnectionStringByProvider As String
    Private _ConnectionStringByName As String

    ''' <summary>
    ''' Retreive Connection String
    ''' </summary>
    Public ReadOnly Property ConnectionString() As String
        Get
            ' Each read creates a new SQLNative and returns its connection string; nothing is
            ' cached.
            Return New SQLNative().ConnectionString
        End Get
    End Property

    ''' <summary>
    ''' Retreive Connection String of Specific Provider by passing provider's name
    ''' </summary>
    Public Property ConnectionStringByProvider() As String
        Get
            ' The setter only stores the provider name, and the lookup runs again on every read.
            Return GetConnectionStringByProvider(_ConnectionStringByProvider)
        End Get
        Set(ByVal _ConnectionStringByProviderName As String)
            _ConnectionStringByProvider = _ConnectionStringByProviderName
        End Set
    End Property

    ''' <summary>
    ''' Retreive Connection String of Specific Provider by passing connection name
    ''' </summary>
    Public Property ConnectionStringByName() As String
        Get
            Return GetConnectionStringByName(_ConnectionStringByName)
        End Get
        Set(ByVal _ConnectionStringByProviderName As String)
            _ConnectionStringByName = _ConnectionStringByProviderName
        End Set
    End Property

    ''' <summary>
    ''' return and Retreive Connection String of Specific Provider by passing provider's name
    ''' </summary>
    ''' <param name="_ConnectionStringByProvider"></param>
    ''' <returns>Connection String</returns>
    Public Function GetConnectionStringByProvider(ByVal _ConnectionStringByProvider As String) As String
        Dim sConnectionString As String = Nothing

        Dim oConfigManager As ConnectionStringSettingsCollection
        oConfigManager = ConfigurationManager.ConnectionStrings()
        If Not (oConfigManager Is Nothing) Then
            For Each CS As ConnectionStringSettings In oConfigManager
                ' The first entry in collection order with this provider name wins. The collection
                ' also holds entries inherited from machine-level configuration. The result is
                ' Nothing when no entry matches.
                If (CS.ProviderName = _ConnectionStringByProvider) Then
                    sConnectionString = CS.ConnectionString
                    Exit For
                End If
            Next
        End If

        Return sConnectionString
    End Function

    ''' <summary>
    ''' Retreive Connection String of Specific Provider by passing connection name
    ''' </summary>
    ''' <param name="_ConnectionStringByName">Connection Name/Key</param>
    ''' <returns>Connection String</returns>
    Public Function GetConnectionStringByName(ByVal _ConnectionStringByName As String) As String
        Dim sConnectionString As String = Nothing

        Dim cCS As ConnectionStringSettings
        ' The name indexer returns Nothing for an unknown name, which leaves the result Nothing.
        cCS = ConfigurationManager.ConnectionStrings(_ConnectionStringByName)
        If Not (cCS Is Nothing) Then
            sConnectionString = cCS.ConnectionString
        End If

        Return sConnectionString
    End Function

End Class
