' Maps one project_misc row onto public properties and writes it back through the SqlConnection
' stored in the session under "cnGlobal". The string constructor reads the row by reflection,
' matching columns to properties by name, while the empty constructor starts with every property
' unset, ready for an insert. Insert copies only set properties into a schema-only row. Update
' edits the stored row and then sets to DBNull every column whose property is Nothing, so it
' writes the whole object rather than only the set fields. Delete sends its SQL through SQLNative.
Option Strict On

Imports System
Imports System.Data
Imports System.Data.Sql
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class project_misc
    Public Property project_misc_id As Guid
    Public Property project_id As Guid
    Public Property ol_client_id As Nullable(Of Integer)
    Public Property completed_year As Nullable(Of Integer)
    Public Property completion_date As Nullable(Of DateTime)
    Public Property construction_cost As Nullable(Of Double)
    Public Property construction_measure As Nullable(Of Double)
    Public Property description_long As String
    Public Property description_short As String
    Public Property sitework_measurement As Nullable(Of Double)
    Public Property start_date As Nullable(Of DateTime)
    Public Property misc As String
    Public Property sitework_unit As String
    Public Property construction_unit As String
    Public Property photo_folder_id As Nullable(Of Guid)
    Public Property notes_secure As String

    Private _ds_project_misc As DataSet
    Private _da_project_misc As SqlDataAdapter
    Private _cmdBuilder As SqlCommandBuilder

    ''' <summary>
    ''' Loads the row whose project_misc_id is p_id. Each column whose name matches a property name
    ''' exactly, case included, is copied. DBNull columns and a missing row leave properties
    ''' Nothing. Any exception while loading is passed on to the caller.
    ''' </summary>
    Public Sub New(p_id As String)
        Dim dtProjectMisc As New DataTable
        Try
            ' Doubling the quotes keeps p_id inside its string literal; a result of Nothing or an
            ' empty table skips the copy loop below.
            dtProjectMisc = mdlData.gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), "SELECT * FROM project_misc WHERE project_misc_id = '" & Replace(p_id, "'", "''") & "';")

            If Not dtProjectMisc Is Nothing AndAlso dtProjectMisc.Rows.Count > 0 Then
                For Each prop As System.Reflection.PropertyInfo In Me.GetType.GetProperties
                    For Each col As DataColumn In dtProjectMisc.Columns
                        If col.ColumnName = prop.Name Then
                            ' SetValue does no type conversion, so each matching column's type
                            ' must fit the property type exactly; for example, an int column fills
                            ' Nullable(Of Integer), but a smallint (Int16) column would throw.
                            If Not dtProjectMisc.Rows(0).Item(col.ColumnName) Is DBNull.Value Then prop.SetValue(Me, dtProjectMisc.Rows(0).Item(col.ColumnName), Nothing)
                        End If
                    Next
                Next
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Leaves every property at its default, Guid.Empty for the two ids and Nothing for the rest,
    ''' ready for Insert.
    ''' </summary>
    Public Sub New()

    End Sub

    Public Function Insert_project_misc() As Boolean
        'D1 - Data Instantiation (no connection override)
        _da_project_misc = New SqlDataAdapter("SELECT * FROM project_misc WHERE 1=2;", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_project_misc = New DataSet()
        _da_project_misc.Fill(_ds_project_misc)
        _cmdBuilder = New SqlCommandBuilder(_da_project_misc)

        'D2 - Establish New Row Associations
        Dim drNew As DataRow = _ds_project_misc.Tables(0).NewRow
        drNew.BeginEdit()

        If project_misc_id <> Nothing Then drNew("project_misc_id") = project_misc_id
        If project_id <> Nothing Then drNew("project_id") = project_id
        If ol_client_id.HasValue Then drNew("ol_client_id") = ol_client_id
        If completed_year.HasValue Then drNew("completed_year") = completed_year
        If completion_date.HasValue Then drNew("completion_date") = completion_date
        If construction_cost.HasValue Then drNew("construction_cost") = construction_cost
        If construction_measure.HasValue Then drNew("construction_measure") = construction_measure
        ' Comparing a string with <> Nothing treats an empty string as Nothing, so
        ' description_long and description_short are skipped when empty, while the IsNot Nothing
        ' checks below still write an empty string.
        If description_long <> Nothing Then drNew("description_long") = description_long
        If description_short <> Nothing Then drNew("description_short") = description_short
        If sitework_measurement.HasValue Then drNew("sitework_measurement") = sitework_measurement
        If start_date.HasValue Then drNew("start_date") = start_date
        If misc IsNot Nothing Then drNew("misc") = misc
        If sitework_unit IsNot Nothing Then drNew("sitework_unit") = sitework_unit
        If construction_unit IsNot Nothing Then drNew("construction_unit") = construction_unit
        If photo_folder_id.HasValue Then drNew("photo_folder_id") = photo_folder_id
        If notes_secure IsNot Nothing Then drNew("notes_secure") = notes_secure

        drNew.EndEdit()
        _ds_project_misc.Tables(0).Rows.Add(drNew)
        _da_project_misc.Update(_ds_project_misc)

        Return True
    End Function

    Public Function Update_project_misc(p_id As Guid) As Boolean
        'D1 - Data Instantiation (no connection override)
        _da_project_misc = New SqlDataAdapter("SELECT * FROM project_misc WHERE project_misc_id = '" & p_id.ToString & "';", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_project_misc = New DataSet()
        _da_project_misc.Fill(_ds_project_misc)
        _cmdBuilder = New SqlCommandBuilder(_da_project_misc)

        ' False when the id matches no row; nothing is written in that case.
        If _ds_project_misc.Tables(0).Rows.Count = 0 Then Return False

        'D2 - Establish New Row Associations
        Dim drDest As DataRow = _ds_project_misc.Tables(0).Rows(0)
        drDest.BeginEdit()

        If project_misc_id <> Nothing Then drDest("project_misc_id") = project_misc_id
        If project_id <> Nothing Then drDest("project_id") = project_id
        If ol_client_id.HasValue Then drDest("ol_client_id") = ol_client_id
        If completed_year.HasValue Then drDest("completed_year") = completed_year
        If completion_date.HasValue Then drDest("completion_date") = completion_date
        If construction_cost.HasValue Then drDest("construction_cost") = construction_cost
        If construction_measure.HasValue Then drDest("construction_measure") = construction_measure
        ' Unlike Insert, an empty string is written here, since IsNot Nothing only skips a null
        ' reference.
        If description_long IsNot Nothing Then drDest("description_long") = description_long
        If description_short IsNot Nothing Then drDest("description_short") = description_short
        If sitework_measurement.HasValue Then drDest("sitework_measurement") = sitework_measurement
        If start_date.HasValue Then drDest("start_date") = start_date
        If misc IsNot Nothing Then drDest("misc") = misc
        If sitework_unit IsNot Nothing Then drDest("sitework_unit") = sitework_unit
        If construction_unit IsNot Nothing Then drDest("construction_unit") = construction_unit
        If photo_folder_id.HasValue Then drDest("photo_folder_id") = photo_folder_id
        If notes_secure IsNot Nothing Then drDest("notes_secure") = notes_secure

        ' Runs after the copies above and clears every column whose property is Nothing, meaning a
        ' Nullable without a value or a null string. For example, with completed_year unset, the
        ' stored year becomes DBNull even if the row had one. The two Guid ids box to a non-null
        ' value, so they are never cleared; a Guid.Empty id just keeps the stored value.
        For Each prop As System.Reflection.PropertyInfo In Me.GetType.GetProperties
            For Each col As DataColumn In _ds_project_misc.Tables(0).Columns
                If col.ColumnName = prop.Name Then
                    If prop.GetValue(Me, Nothing) Is Nothing Then drDest.Item(col.ColumnName) = DBNull.Value
                End If
            Next
        Next

        drDest.EndEdit()
        _da_project_misc.Update(_ds_project_misc)

        Return True
    End Function

    ''' <summary>
    ''' Returns True when ExecuteSql gives a nonzero result for the single id.
    ''' </summary>
    Public Function Delete_project_misc(p_id As Guid) As Boolean
        Dim sql As String
        sql = "DELETE FROM project_misc WHERE project_misc_id = '" & p_id.ToString & "';"
        Dim sqln As New SQLNative
        Return sqln.ExecuteSql(sql, False) <> 0
    End Function

End Class
