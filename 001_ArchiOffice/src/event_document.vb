' Reads and writes rows of event_document, each pairing an event_id with a document_id. Insert and
' update each build a fresh adapter on the session connection stored under "cnGlobal" and fill a
' DataSet. They then let a command builder generate the SQL, copy only the set properties into a
' row and save it with Update. Delete runs its own statement through SQLNative. Every method turns
' an exception into a False result instead of throwing.
Option Explicit

Imports System
Imports System.Data
Imports Microsoft.VisualBasic
Imports System.Data.SqlClient
Imports System.Web
Public Class event_document
    Inherits Object

    ''' <summary>
    ''' event_id and ol_client_id are Nullable, so Nothing means the column is not written.
    ''' </summary>
    Public Property event_document_id() As Guid
    Public Property event_id() As Nullable(Of Long)
    Public Property document_id() As Guid
    Public Property ol_client_id() As Nullable(Of Short)
    Private _ds_event_document As DataSet
    Private _da_event_document As SqlDataAdapter
    Private _cmdBuilder As SqlCommandBuilder

    ''' <summary>
    ''' Builds an empty, schema-only DataSet on the session connection and copies the set properties
    ''' into one new row. The builder's INSERT then saves that row. True means Update ran without an
    ''' exception.
    ''' </summary>
    Public Function Insert_event_document() As Boolean
        Try

            _da_event_document = New SqlDataAdapter("SELECT * FROM event_document WHERE 1=2;", _
                                          DirectCast(HttpContext.Current.Session("cnGlobal"), SqlConnection))
            _ds_event_document = New DataSet
            _da_event_document.Fill(_ds_event_document)
            _cmdBuilder = New SqlCommandBuilder(_da_event_document)
            Dim drNew As DataRow = _ds_event_document.Tables(0).NewRow
            drNew.BeginEdit()
            ' This variable is never assigned, so it holds a Guid's default value. Both Guid
            ' properties are compared against it: one still at that default counts as unset and is
            ' not copied.
            Dim l_event_document_id As Guid
            If event_document_id <> l_event_document_id Then
                drNew("event_document_id") = event_document_id
            End If
            If event_id IsNot Nothing Then
                drNew("event_id") = event_id
            End If
            If document_id <> l_event_document_id Then
                drNew("document_id") = document_id
            End If
            If Not ol_client_id Is Nothing Then
                drNew("ol_client_id") = ol_client_id
            End If

            drNew.EndEdit()
            _ds_event_document.Tables(0).Rows.Add(drNew)
            _da_event_document.Update(_ds_event_document)
            Insert_event_document = True
        Catch ex As Exception
            Insert_event_document = False
        End Try
    End Function

    ''' <summary>
    ''' Loads the row whose event_document_id is p_id. It overwrites only the properties that are
    ''' set and saves through the builder's UPDATE.
    ''' </summary>
    Public Function Update_event_document(ByVal p_id As Guid) As Boolean
        Try

            _da_event_document = New SqlDataAdapter("SELECT * FROM event_document WHERE event_document_id = " & _
                                                "'" & p_id.ToString & "';", _
                                                DirectCast(HttpContext.Current.Session("cnGlobal"), SqlConnection))
            _ds_event_document = New DataSet
            _da_event_document.Fill(_ds_event_document)
            _cmdBuilder = New SqlCommandBuilder(_da_event_document)
            ' Zero rows means there is no such id, so the method returns False before Rows(0)
            ' below could throw.
            If _ds_event_document.Tables(0).Rows.Count = 0 Then
                Update_event_document = False
                Exit Function
            End If

            Dim drEvent_document As DataRow = _ds_event_document.Tables(0).Rows(0)
            drEvent_document.BeginEdit()
            Dim l_event_document_id As Guid
            If event_document_id <> l_event_document_id Then
                drEvent_document("event_document_id") = event_document_id
            End If
            If event_id IsNot Nothing Then
                drEvent_document("event_id") = event_id
            End If
            If document_id <> l_event_document_id Then
                drEvent_document("document_id") = document_id
            End If
            If Not ol_client_id Is Nothing Then
                drEvent_document("ol_client_id") = ol_client_id
            End If

            drEvent_document.EndEdit()
            _da_event_document.Update(_ds_event_document)
            Update_event_document = True
        Catch ex As Exception
            Update_event_document = False
        End Try
    End Function

    ''' <summary>
    ''' Returns whatever SQLNative.ExecuteSql reports, or False on any exception.
    ''' </summary>
    Public Function Delete_event_document(ByVal p_id As Guid) As Boolean
        Try
            Dim strSql As String = _
                "DELETE FROM event_document WHERE event_document_id = " & _
                "'" & p_id.ToString & "';"
            Dim objSQL As New SQLNative
            Delete_event_document = objSQL.ExecuteSql(strSql, False)
        Catch ex As Exception
            Delete_event_document = False
        End Try

    End Function
End Class
