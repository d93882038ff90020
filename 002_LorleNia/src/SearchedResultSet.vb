' Keeps one searched DataTable and its table name per ASP.NET session, stored in that session
' under the session's own ID as the key. FillSearchedResultSet overwrites that slot.
' GetSearchedResultSet reads it, first seeding an empty table and an empty name when nothing is
' stored, so callers get a result rather than Nothing. The generic comparer passes each call to
' the framework's default DataRowComparer for typed rows.
Imports Microsoft.VisualBasic
Imports System.Data

Public NotInheritable Class DataRowComparer(Of TDataRow As DataRow)
    Implements IEqualityComparer(Of TDataRow)

    Public Overloads Function Equals(ByVal leftRow As TDataRow, ByVal rightRow As TDataRow) As Boolean Implements System.Collections.Generic.IEqualityComparer(Of TDataRow).Equals
        ' Rows compare equal by their column values, not by reference.
        Return System.Data.DataRowComparer.Default.Equals(leftRow, rightRow)
    End Function

    Public Overloads Function GetHashCode(ByVal obj As TDataRow) As Integer Implements System.Collections.Generic.IEqualityComparer(Of TDataRow).GetHashCode
        Return System.Data.DataRowComparer.Default.GetHashCode(obj)
    End Function
End Class
Public Class SearchedResultSet
    Public Property DataTable() As DataTable
        Get
            Return m_DataTable
        End Get
        Set(ByVal value As DataTable)
            m_DataTable = Value
        End Set
    End Property
    Private m_DataTable As DataTable
    Public Property TableName() As String
        Get
            Return m_TableName
        End Get
        Set(ByVal value As String)
            m_TableName = Value
        End Set
    End Property
    Private m_TableName As String
    Public Shared Sub FillSearchedResultSet(ByRef _page As Web.UI.Page, ByVal _tableName As String, ByVal _dataTable As DataTable)
        Dim searchedRS As New SearchedResultSet()

        searchedRS.DataTable = _dataTable
        searchedRS.TableName = _tableName

        ' A second call in the same session replaces the earlier result.
        _page.Session.Item(_page.Session.SessionID) = searchedRS
    End Sub
    Public Shared Function GetSearchedResultSet(ByRef _page As Web.UI.Page) As SearchedResultSet

        ' Seeding only when the slot is empty keeps an existing result intact.
        If _page.Session.Item(_page.Session.SessionID) Is Nothing Then
            Dim searchedRS As New SearchedResultSet()
            searchedRS.DataTable = New DataTable()
            searchedRS.TableName = String.Empty

            _page.Session.Item(_page.Session.SessionID) = searchedRS
        End If

        ' The cast throws if some other kind of object was stored under the session ID key.
        Return CType(_page.Session.Item(_page.Session.SessionID), SearchedResultSet)
    End Function

End Class
