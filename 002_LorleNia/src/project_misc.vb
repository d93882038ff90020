' Holds one project_misc record, the extra descriptive and cost details of a project, and reads or
' writes it through the session's "cnGlobal" SqlConnection. The string constructor fills the
' properties from the matching row by pairing column names with property names. Insert and Update
' copy the properties back into a DataSet row that an SqlCommandBuilder saves, and Delete sends
' plain SQL through SQLNative. Update differs from Insert in that unset nullable and String
' properties clear their columns.
Imports System.Data.SqlClient
Imports System.Web

Public Class project_misc
    Public Property project_misc_id As Guid
    Public Property project_id As Guid
    Public Property ol_client_id As Integer?
    Public Property completed_year As Integer?
    Public Property completion_date As Date?
    Public Property construction_cost As Double?
    Public Property construction_measure As Double?
    Public Property description_long As String
    Public Property description_short As String
    Public Property sitework_measurement As Double?
    Public Property start_date As Date?
    Public Property misc As String
    Public Property sitework_unit As String
    Public Property construction_unit As String
    Public Property photo_folder_id As Guid?
    Public Property notes_secure As String

    ''' <summary>
    ''' No matching row leaves every property at its default. Any exception while loading is
    ''' passed on to the caller.
    ''' </summary>
    Sub New(p_id As String)
        Dim dt As New DataTable
        Try
            ' Apostrophes in p_id are doubled so the id stays a single quoted literal.
            dt = mdlData.gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), "SELECT * FROM project_misc WHERE project_misc_id = '" & Replace(p_id, "'", "''") & "';")

            ' Returning here leaves the object exactly as the parameterless constructor would.
            If dt Is Nothing OrElse dt.Rows.Count <= 0 Then
                Exit Sub
            End If

            ' Each public property is paired with the column of the same name. Properties with no
            ' such column, and NULL values, are left at their defaults.
            For Each prp As Reflection.PropertyInfo In Me.GetType.GetProperties
                For Each col As DataColumn In dt.Columns
                    If col.ColumnName = prp.Name Then
                        If dt.Rows(0)(col.ColumnName) IsNot DBNull.Value Then
                            ' The raw column value is assigned, so its type has to fit the
                            ' property; for example, an int column fits Integer?. A mismatch
                            ' raises an exception.
                            prp.SetValue(Me, dt.Rows(0)(col.ColumnName), Nothing)
                        End If
                    End If
                Next
            Next

        Catch ex As Exception
            Throw
        End Try

    End Sub
    ''' <summary>
    ''' Used for new records (001's pages). Every property starts as Nothing or Guid.Empty.
    ''' </summary>
    Public Sub New()

    End Sub
    ''' <summary>
    ''' These are rebuilt on every Insert or Update call, so nothing carries over between calls.
    ''' </summary>
    Private _ds_project_misc As DataSet
    Private _da_project_misc As SqlDataAdapter
    Private _cmdBuilder As SqlCommandBuilder

    Public Function Insert_project_misc() As Boolean
        ' 1=2 fetches no data, only the schema that NewRow needs.
        _da_project_misc = New SqlDataAdapter("SELECT * FROM project_misc WHERE 1=2;", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_project_misc = New DataSet
        _da_project_misc.Fill(_ds_project_misc)
        ' Must be created before Update so the adapter has an INSERT command.
        _cmdBuilder = New SqlCommandBuilder(_da_project_misc)

        Dim row As DataRow
        row = _ds_project_misc.Tables(0).NewRow
        row.BeginEdit()
        ' Guid properties are compared with Guid.Empty, and nullable and String ones with Nothing.
        ' An unset value leaves the new row's column DBNull.
        If project_misc_id <> Nothing Then
            row("project_misc_id") = project_misc_id
        End If
        If project_id <> Nothing Then
            row("project_id") = project_id
        End If
        If ol_client_id IsNot Nothing Then
            row("ol_client_id") = ol_client_id
        End If
        If completed_year IsNot Nothing Then
            row("completed_year") = completed_year
        End If
        If completion_date IsNot Nothing Then
            row("completion_date") = completion_date
        End If
        If construction_cost IsNot Nothing Then
            row("construction_cost") = construction_cost
        End If
        If construction_measure IsNot Nothing Then
            row("construction_measure") = construction_measure
        End If
        If description_long IsNot Nothing Then
            row("description_long") = description_long
        End If
        If description_short IsNot Nothing Then
            row("description_short") = description_short
        End If
        If sitework_measurement IsNot Nothing Then
            row("sitework_measurement") = sitework_measurement
        End If
        If start_date IsNot Nothing Then
            row("start_date") = start_date
        End If
        If misc IsNot Nothing Then
            row("misc") = misc
        End If
        If sitework_unit IsNot Nothing Then
            row("sitework_unit") = sitework_unit
        End If
        If construction_unit IsNot Nothing Then
            row("construction_unit") = construction_unit
        End If
        ' photo_folder_id is a Guid?, so unlike the Guid ids it is skipped only when it holds no
        ' value; a Guid.Empty value is written.
        If photo_folder_id IsNot Nothing AndAlso photo_folder_id IsNot Nothing Then
            row("photo_folder_id") = photo_folder_id
        End If
        If notes_secure IsNot Nothing Then
            row("notes_secure") = notes_secure
        End If
        row.EndEdit()
        _ds_project_misc.Tables(0).Rows.Add(row)
        _da_project_misc.Update(_ds_project_misc)

        ' Errors from Update are thrown, so the result is always True.
        Return True

    End Function

    Public Function Update_project_misc(p_id As Guid) As Boolean
        _da_project_misc = New SqlDataAdapter("SELECT * FROM project_misc WHERE project_misc_id = '" & p_id.ToString & "';", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_project_misc = New DataSet
        _da_project_misc.Fill(_ds_project_misc)
        _cmdBuilder = New SqlCommandBuilder(_da_project_misc)


        ' If no row has this id, nothing is written and False is returned.
        If _ds_project_misc.Tables(0).Rows.Count = 0 Then
            Return False
        End If
        Dim row As DataRow
        row = _ds_project_misc.Tables(0).Rows(0)
        row.BeginEdit()
        ' These copies only take effect for set values; the loop below blanks the rest.
        If project_misc_id <> Nothing Then
            row("project_misc_id") = project_misc_id
        End If
        If project_id <> Nothing Then
            row("project_id") = project_id
        End If
        If ol_client_id IsNot Nothing Then
            row("ol_client_id") = ol_client_id
        End If
        If completed_year IsNot Nothing Then
            row("completed_year") = completed_year
        End If
        If completion_date IsNot Nothing Then
            row("completion_date") = completion_date
        End If
        If construction_cost IsNot Nothing Then
            row("construction_cost") = construction_cost
        End If
        If construction_measure IsNot Nothing Then
            row("construction_measure") = construction_measure
        End If
        If description_long IsNot Nothing Then
            row("description_long") = description_long
        End If
        If description_short IsNot Nothing Then
            row("description_short") = description_short
        End If
        If sitework_measurement IsNot Nothing Then
            row("sitework_measurement") = sitework_measurement
        End If
        If start_date IsNot Nothing Then
            row("start_date") = start_date
        End If
        If misc IsNot Nothing Then
            row("misc") = misc
        End If
        If sitework_unit IsNot Nothing Then
            row("sitework_unit") = sitework_unit
        End If
        If construction_unit IsNot Nothing Then
            row("construction_unit") = construction_unit
        End If
        If photo_folder_id IsNot Nothing Then
            row("photo_folder_id") = photo_folder_id
        End If
        If notes_secure IsNot Nothing Then
            row("notes_secure") = notes_secure
        End If

        ' Any property that is Nothing, including a nullable with no value, sets its column to
        ' NULL. Guid properties box to a value even when they hold Guid.Empty, so project_misc_id
        ' and project_id are never cleared here. Example: description_short = Nothing writes NULL,
        ' while project_id = Guid.Empty keeps the stored id.
        For Each prp As Reflection.PropertyInfo In Me.GetType.GetProperties
            For Each col As DataColumn In _ds_project_misc.Tables(0).Columns
                If col.ColumnName = prp.Name Then
                    If prp.GetValue(Me, Nothing) Is Nothing Then
                        row(col.ColumnName) = DBNull.Value
                    End If
                End If
            Next
        Next
        row.EndEdit()
        _da_project_misc.Update(_ds_project_misc)
        Return True
    End Function

    Public Function Delete_project_misc(p_id As Guid) As Boolean
        ' Only the row with this id is removed; Guid text contains no quotes that would need
        ' escaping.
        Dim sqlstatement As String = "DELETE FROM project_misc WHERE project_misc_id = '" & p_id.ToString & "';"
        Dim sql As New SQLNative
        Return sql.ExecuteSql(sqlstatement, False) <> False
    End Function
End Class
