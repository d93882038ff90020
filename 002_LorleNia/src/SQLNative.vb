Imports System.Data.SqlClient

''' <summary>
''' Runs T-SQL against the company database. The start (mdlStartUp, mdlReportCenterConnector,
''' Default) calls New(connectionString, timeout) once and throws the instance away: the string and
''' the timeout stay in shared state for every later New(). Parameters given with AddParameter go
''' with the next statement run, then are cleared. Each call opens and closes its own connection; a
''' reader closes its connection when the caller closes the reader.
''' </summary>
Public Class SQLNative

    Private Shared s_ConnectionString As String = ""
    Private Shared s_CommandTimeout As Integer = 30

    Private ReadOnly m_Parameters As New List(Of SqlParameter)

    Public Property AutoCloseConnection As Boolean = True

    Public Sub New()
    End Sub

    Public Sub New(ByVal pConnectionString As String, ByVal pCommandTimeout As Integer)
        s_ConnectionString = pConnectionString
        s_CommandTimeout = pCommandTimeout
    End Sub

    Public ReadOnly Property ConnectionString As String
        Get
            Return s_ConnectionString
        End Get
    End Property

    Public Sub AddParameter(ByVal pName As String, ByVal pType As SqlDbType, ByVal pValue As Object)
        Dim prm As New SqlParameter(pName, pType)
        prm.Value = If(pValue Is Nothing, DBNull.Value, pValue)
        m_Parameters.Add(prm)
    End Sub

    Private Function NewCommand(ByVal pSql As String, ByVal pUseParameters As Boolean) As SqlCommand
        Dim cmd As New SqlCommand(pSql, New SqlConnection(s_ConnectionString))
        cmd.CommandTimeout = s_CommandTimeout
        If pUseParameters Then cmd.Parameters.AddRange(m_Parameters.ToArray())
        m_Parameters.Clear()
        cmd.Connection.Open()
        Return cmd
    End Function

    ''' <summary>Returns the number of rows the statement touched.</summary>
    Public Function ExecuteSql(ByVal pSql As String, Optional ByVal pUseParameters As Boolean = True) As Integer
        Using cmd As SqlCommand = NewCommand(pSql, pUseParameters)
            Try
                Return cmd.ExecuteNonQuery()
            Finally
                cmd.Connection.Close()
            End Try
        End Using
    End Function

    Public Function ExecuteSP(ByVal pProcedureName As String) As Integer
        Using cmd As SqlCommand = NewCommand(pProcedureName, True)
            Try
                cmd.CommandType = CommandType.StoredProcedure
                Return cmd.ExecuteNonQuery()
            Finally
                cmd.Connection.Close()
            End Try
        End Using
    End Function

    Public Function ExecuteScalar(ByVal pSql As String) As Object
        Using cmd As SqlCommand = NewCommand(pSql, True)
            Try
                Return cmd.ExecuteScalar()
            Finally
                cmd.Connection.Close()
            End Try
        End Using
    End Function

    Public Function ExecuteSqlReader(ByVal pSql As String) As SqlDataReader
        Dim cmd As SqlCommand = NewCommand(pSql, True)
        Return cmd.ExecuteReader(CommandBehavior.CloseConnection)
    End Function

    Public Function ExecuteSqlDataSet(ByVal pSql As String, Optional ByVal pTableName As String = "Table") As DataSet
        Dim ds As New DataSet
        Using cmd As SqlCommand = NewCommand(pSql, True)
            Try
                Using da As New SqlDataAdapter(cmd)
                    da.Fill(ds, pTableName)
                End Using
            Finally
                cmd.Connection.Close()
            End Try
        End Using
        Return ds
    End Function

    Public Function ExecuteSqlDatatable(ByVal pSql As String) As DataTable
        Return ExecuteSqlDataSet(pSql).Tables(0)
    End Function

End Class
