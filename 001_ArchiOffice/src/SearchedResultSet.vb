''' <summary>
''' Holds one search result, a DataTable with a table name, per user session, stored in the session
''' under a key equal to the session's own ID. FillSearchedResultSet replaces the stored result,
''' while GetSearchedResultSet returns it, storing an empty table and empty name first when nothing
''' is there yet.
''' </summary>
Public Class SearchedResultSet

    ' -- Fields --
    Private _DataTable As DataTable
    Private _TableName As String


    ' -- Properties --
    Public Property DataTable() As DataTable
        Get
            Return _DataTable
        End Get
        Set(ByVal value As DataTable)
            _DataTable = value
        End Set
    End Property

    Public Property TableName() As String
        Get
            Return _TableName
        End Get
        Set(ByVal value As String)
            _TableName = value
        End Set
    End Property


    ' -- Methods --
    Public Shared Sub FillSearchedResultSet(ByRef _page As System.Web.UI.Page, _tableName As String, _dataTable As DataTable)
        Dim _Source As New SearchedResultSet
        _Source.DataTable = _dataTable
        _Source.TableName = _tableName
        ' Each call overwrites the previous entry, so a session keeps at most one result set at a
        ' time.
        _page.Session(_page.Session.SessionID) = _Source
    End Sub

    Public Shared Function GetSearchedResultSet(ByRef _page As System.Web.UI.Page) As SearchedResultSet
        If IsNothing(_page.Session(_page.Session.SessionID)) Then
            Dim _Source As New SearchedResultSet
            _Source.DataTable = New DataTable
            _Source.TableName = String.Empty
            _page.Session(_page.Session.SessionID) = _Source
        End If
        ' DirectCast throws if another object type was stored under this same key.
        Return DirectCast(_page.Session(_page.Session.SessionID), SearchedResultSet)
    End Function
End Class
