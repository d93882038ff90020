' Inserts, updates and deletes one row of the rfi table, using the property values of this object
' as the column values. The two write methods share one pattern: a SqlDataAdapter on the session
' connection "cnGlobal" fills a fresh DataSet. A SqlCommandBuilder then produces the write
' command, the row is edited, and Update sends it. Delete builds a DELETE statement and hands it
' to SQLNative instead of using the adapter. Set the properties before calling Insert_rfi or
' Update_rfi, because only properties that hold a value are copied into the row.
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.HttpContext

Public Class rfi
    ''' <summary>
    ''' Each property matches a column of the same name. A Guid left at its default, or a Nullable
    ''' or String left as Nothing, counts as unset and is never written.
    ''' </summary>
    Public Property rfi_id() As Guid
    Public Property ol_client_id() As Nullable(Of Int16)
    Public Property user_id() As Guid
    Public Property event_id() As Nullable(Of Int64)
    Public Property create_date() As Nullable(Of DateTime)
    Public Property create_time() As String
    Public Property created_by() As Guid
    Public Property modify_date() As Nullable(Of DateTime)
    Public Property modify_time() As String
    Public Property created_by_id() As Guid
    Public Property modified_by_id() As Guid
    Public Property date_returned() As Nullable(Of DateTime)
    Public Property date_received() As Nullable(Of DateTime)
    Public Property description() As String
    Public Property modified_by() As Guid
    Public Property clc_event_id_Selected() As Nullable(Of Int16)
    Public Property clc_due_date() As Nullable(Of DateTime)
    Public Property clc_project_name() As String
    Public Property clc_project_number() As String
    Public Property clc_contact_name() As String
    Public Property clc_project_name_full() As String

    ''' <summary>
    ''' These fields are replaced on every Insert or Update call. They only carry the adapter and
    ''' its DataSet from Fill to Update within that call.
    ''' </summary>
    Dim _ds_rfi As DataSet
    Dim _da_rfi As SqlDataAdapter
    Dim _cmdBuilder As SqlCommandBuilder

    Public Function Insert_rfi() As Boolean

        ' The condition 1=2 matches no row, so Fill returns only the column schema. NewRow then
        ' has exactly the table's columns, all empty.
        _da_rfi = New SqlDataAdapter("SELECT * FROM rfi WHERE 1=2;", CType(Current.Session("cnGlobal"), SqlConnection))
        _ds_rfi = New DataSet
        _da_rfi.Fill(_ds_rfi)

        ' The builder derives INSERT and UPDATE statements from the adapter's SELECT. It must
        ' exist before Update is called, or the adapter has no command for the changed row.
        _cmdBuilder = New SqlCommandBuilder(_da_rfi)

        Dim newrow As DataRow = _ds_rfi.Tables(0).NewRow()

        With newrow
            .BeginEdit()
            ' A Guid compared with Nothing is compared with its default value. An unset id is
            ' therefore skipped, and on insert that column gets whatever the database supplies.
            If Me.rfi_id <> Nothing Then .Item("rfi_id") = Me.rfi_id
            ' Here the value is written in its string form, so 7 is stored as "7". The rfi_contact
            ' and rfi_project classes assign it unconverted.
            If Not IsNothing(Me.ol_client_id) Then .Item("ol_client_id") = Me.ol_client_id.ToString
            If Me.user_id <> Nothing Then .Item("user_id") = Me.user_id
            If Not IsNothing(Me.event_id) Then .Item("event_id") = Me.event_id
            If Not IsNothing(Me.create_date) Then .Item("create_date") = Me.create_date
            If Not Me.create_time Is Nothing Then .Item("create_time") = Me.create_time
            If Me.created_by <> Nothing Then .Item("created_by") = Me.created_by
            If Not IsNothing(Me.modify_date) Then .Item("modify_date") = Me.modify_date
            If Not Me.modify_time Is Nothing Then .Item("modify_time") = Me.modify_time
            If Me.created_by_id <> Nothing Then .Item("created_by_id") = Me.created_by_id
            If Me.modified_by_id <> Nothing Then .Item("modified_by_id") = Me.modified_by_id
            If Not IsNothing(Me.date_returned) Then .Item("date_returned") = Me.date_returned
            If Not IsNothing(Me.date_received) Then .Item("date_received") = Me.date_received
            ' Only Nothing is skipped for strings. An empty string is still written to the column.
            If Not Me.description Is Nothing Then .Item("description") = Me.description
            If Me.modified_by <> Nothing Then .Item("modified_by") = Me.modified_by
            If Not IsNothing(Me.clc_event_id_Selected) Then .Item("clc_event_id_Selected") = Me.clc_event_id_Selected
            If Not IsNothing(Me.clc_due_date) Then .Item("clc_due_date") = Me.clc_due_date
            If Not Me.clc_project_number Is Nothing Then .Item("clc_project_number") = Me.clc_project_number
            If Not Me.clc_contact_name Is Nothing Then .Item("clc_contact_name") = Me.clc_contact_name
            If Not Me.clc_project_name Is Nothing Then .Item("clc_project_name") = Me.clc_project_name
            If Not Me.clc_project_name_full Is Nothing Then .Item("clc_project_name_full") = Me.clc_project_name_full
            .EndEdit()

        End With

        ' Adding the row marks it Added, which makes the adapter run the generated INSERT.
        _ds_rfi.Tables(0).Rows.Add(newrow)
        _da_rfi.Update(_ds_rfi)

        ' The result is True whenever the method returns. A failure in Fill or Update shows up as
        ' an exception instead.
        Return True
    End Function

    Public Function Update_rfi(ByVal p_id As Guid) As Boolean
        ' The Guid's text form is placed inside quotes in the query, so at most the row with that
        ' rfi_id is loaded.
        _da_rfi = New SqlDataAdapter("SELECT * FROM rfi WHERE rfi_id = '" & p_id.ToString & "';", CType(Current.Session("cnGlobal"), SqlConnection))
        _ds_rfi = New DataSet
        _da_rfi.Fill(_ds_rfi)

        _cmdBuilder = New SqlCommandBuilder(_da_rfi)

        ' If no row has that id, nothing is written and the caller gets False.
        If _ds_rfi.Tables(0).Rows.Count = 0 Then Return False

        ' Unset properties leave the stored value untouched. This method can therefore never set a
        ' column back to null.
        Dim newrow As DataRow = _ds_rfi.Tables(0).Rows(0)
        With newrow
            .BeginEdit()
            If Me.rfi_id <> Nothing Then .Item("rfi_id") = Me.rfi_id
            If Not IsNothing(Me.ol_client_id) Then .Item("ol_client_id") = Me.ol_client_id.ToString
            If Me.user_id <> Nothing Then .Item("user_id") = Me.user_id
            If Not IsNothing(Me.event_id) Then .Item("event_id") = Me.event_id
            If Not IsNothing(Me.create_date) Then .Item("create_date") = Me.create_date
            If Not Me.create_time Is Nothing Then .Item("create_time") = Me.create_time
            If Me.created_by <> Nothing Then .Item("created_by") = Me.created_by
            If Not IsNothing(Me.modify_date) Then .Item("modify_date") = Me.modify_date
            If Not Me.modify_time Is Nothing Then .Item("modify_time") = Me.modify_time
            If Me.created_by_id <> Nothing Then .Item("created_by_id") = Me.created_by_id
            If Me.modified_by_id <> Nothing Then .Item("modified_by_id") = Me.modified_by_id
            If Not IsNothing(Me.date_returned) Then .Item("date_returned") = Me.date_returned
            If Not IsNothing(Me.date_received) Then .Item("date_received") = Me.date_received
            If Not Me.description Is Nothing Then .Item("description") = Me.description
            If Me.modified_by <> Nothing Then .Item("modified_by") = Me.modified_by
            If Not IsNothing(Me.clc_event_id_Selected) Then .Item("clc_event_id_Selected") = Me.clc_event_id_Selected
            If Not IsNothing(Me.clc_due_date) Then .Item("clc_due_date") = Me.clc_due_date
            If Not Me.clc_project_number Is Nothing Then .Item("clc_project_number") = Me.clc_project_number
            If Not Me.clc_contact_name Is Nothing Then .Item("clc_contact_name") = Me.clc_contact_name
            If Not Me.clc_project_name Is Nothing Then .Item("clc_project_name") = Me.clc_project_name
            If Not Me.clc_project_name_full Is Nothing Then .Item("clc_project_name_full") = Me.clc_project_name_full

            .EndEdit()

        End With
        ' The edited row is now Modified, so the adapter sends the builder's UPDATE for it.
        _da_rfi.Update(_ds_rfi)
        Return True
    End Function

    Public Function Delete_rfi(ByVal p_id As Guid) As Boolean
        Dim _sql As String = "DELETE FROM rfi WHERE rfi_id = '" & p_id.ToString & "';"
        Dim SQL As New SQLNative
        ' Returns True when ExecuteSql's result is not zero.
        Return (SQL.ExecuteSql(_sql, False) <> 0)
    End Function


End Class
