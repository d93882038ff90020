' Supplies database connections in two ways: by reading the Provider entry of the "AppProvider"
' configuration section and creating the matching connection class, or by asking
' DbProviderFactories for a factory by provider name. GetConnection relies on GetProvider, and the
' connections it returns have no connection string yet.
Imports System.Configuration
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Data.Odbc
Imports System.Data.OleDb
Imports System.Collections.Generic

Public Class ProviderFactory


    Public Shared Function GetConnection() As IDbConnection
        ' The enum names PostgreSQL and MySQL, but they fall to Case Else and yield Nothing.
        Select Case GetProvider()
            Case EnumProviders.ODBC
                Return New OdbcConnection()
            Case EnumProviders.SQLClient
                Return New SqlConnection()
            Case EnumProviders.OLEDB
                Return New OleDbConnection()
            Case Else
                Return Nothing
        End Select
    End Function

    Public Shared Function GetProvider() As EnumProviders
        Dim ht As IDictionary = ConfigurationManager.GetSection("AppProvider")
        ' The stored value is converted to the enum. If the section is absent, ht is Nothing and
        ' this line throws.
        Return ht("Provider")
    End Function

    Public Shared Function CreateDbConnection(providerName As String, connectionString As String) As DbConnection
        Dim vConnection As DbConnection = Nothing
        ' A Nothing connection string skips all work and returns Nothing; an empty string still
        ' goes on to create a connection.
        If Not connectionString Is Nothing Then
            Try
                Dim dbProviderFactory As DbProviderFactory = DbProviderFactories.GetFactory(providerName)
                vConnection = dbProviderFactory.CreateConnection()
                vConnection.ConnectionString = connectionString
            Catch ex As Exception
                ' On any failure, including an unknown provider name or an invalid connection
                ' string, the message is shown and Nothing is returned instead of a partly set-up
                ' connection.
                If Not vConnection Is Nothing Then
                    vConnection = Nothing
                End If
                Alert.Show(ex.Message)
            End Try
        End If
        Return vConnection
    End Function

    Enum EnumProviders
        ODBC = 0
        SQLClient = 1
        OLEDB = 2
        PostgreSQL = 3
        MySQL = 4
    End Enum

End Class
