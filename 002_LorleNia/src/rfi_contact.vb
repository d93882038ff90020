' Maintains the rfi_contact table, which pairs an rfi_id with a contact_id. Insert and Update
' follow the same adapter and command-builder pattern as the rfi class. Each write copies only the
' properties that are set, on the session connection "cnGlobal". The two Delete overloads send
' DELETE text through SQLNative: one removes every row of an rfi, and the other removes one
' specific pairing.
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.HttpContext

Public Class rfi_contact
    Public Property rfi_contact_id() As Guid
    Public Property rfi_id() As Guid
    Public Property contact_id() As Guid
    Public Property ol_client_id() As Nullable(Of Int16)

    Dim _ds_rfi_contact As DataSet
    Dim _da_rfi_contact As SqlDataAdapter
    Dim _cmdBuilder As SqlCommandBuilder

    Public Function Insert_rfi_contact() As Boolean

        _da_rfi_contact = New SqlDataAdapter("SELECT * FROM rfi_contact WHERE 1=2;", CType(Current.Session("cnGlobal"), SqlConnection))
        _ds_rfi_contact = New DataSet
        _da_rfi_contact.Fill(_ds_rfi_contact)

        _cmdBuilder = New SqlCommandBuilder(_da_rfi_contact)

        Dim newrow As DataRow = _ds_rfi_contact.Tables(0).NewRow()

        With newrow
            .BeginEdit()
            ' Same rule as in rfi: an id left at its Guid default is not written, so the column
            ' gets the database default.
            If Me.rfi_contact_id <> Nothing Then .Item("rfi_contact_id") = Me.rfi_contact_id
            If Me.rfi_id <> Nothing Then .Item("rfi_id") = Me.rfi_id
            If Me.contact_id <> Nothing Then .Item("contact_id") = Me.contact_id
            ' The nullable value is assigned as it is, not turned into a string as in the rfi
            ' class.
            If Not IsNothing(Me.ol_client_id) Then .Item("ol_client_id") = Me.ol_client_id
            .EndEdit()

        End With

        _ds_rfi_contact.Tables(0).Rows.Add(newrow)
        _da_rfi_contact.Update(_ds_rfi_contact)

        Return True
    End Function

    Public Function Update_rfi_contact(ByVal p_id As Guid) As Boolean
        _da_rfi_contact = New SqlDataAdapter("SELECT * FROM rfi_contact WHERE rfi_contact_id = '" & p_id.ToString & "';", CType(Current.Session("cnGlobal"), SqlConnection))
        _ds_rfi_contact = New DataSet
        _da_rfi_contact.Fill(_ds_rfi_contact)

        _cmdBuilder = New SqlCommandBuilder(_da_rfi_contact)

        ' An unknown rfi_contact_id gives False and writes nothing.
        If _ds_rfi_contact.Tables(0).Rows.Count = 0 Then Return False

        Dim newrow As DataRow = _ds_rfi_contact.Tables(0).Rows(0)
        With newrow
            .BeginEdit()
            If Me.rfi_contact_id <> Nothing Then .Item("rfi_contact_id") = Me.rfi_contact_id
            If Me.rfi_id <> Nothing Then .Item("rfi_id") = Me.rfi_id
            If Me.contact_id <> Nothing Then .Item("contact_id") = Me.contact_id
            If Not IsNothing(Me.ol_client_id) Then .Item("ol_client_id") = Me.ol_client_id
            .EndEdit()

        End With
        _da_rfi_contact.Update(_ds_rfi_contact)
        Return True
    End Function

    Public Function Delete_rfi_contact(ByVal p_id As Guid) As Boolean
        ' Despite the parameter name, this matches on rfi_id. It removes every contact row linked
        ' to that rfi, not one link.
        Dim _sql As String = "DELETE FROM rfi_contact WHERE rfi_id = '" & p_id.ToString & "';"
        Dim SQL As New SQLNative
        Return (SQL.ExecuteSql(_sql, False) <> 0)
    End Function

    Public Function Delete_rfi_contact(ByVal rfi_contact_id As Guid, ByVal rfi_id As Guid) As Boolean
        ' Both ids must match, so only the one pairing of that contact with that rfi is removed.
        Dim _sql As String = "DELETE FROM rfi_contact WHERE rfi_contact_id = '" & rfi_contact_id.ToString & "' AND rfi_id='" & rfi_id.ToString & "';"
        Dim SQL As New SQLNative
        Return (SQL.ExecuteSql(_sql, False) <> 0)
    End Function

End Class
