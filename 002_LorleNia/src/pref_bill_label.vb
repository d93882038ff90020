' Maps one row of the pref_bill_label table onto typed properties and writes it back through
' ADO.NET. A caller sets only the properties it wants stored, then calls the insert, update or
' delete method. Fields that were never set stay in their reset state (Nothing, an empty Nullable
' or a default Guid) and are skipped when the row is built. Insert and update each open a fresh
' SqlDataAdapter on the session's "cnGlobal" connection, let a SqlCommandBuilder derive the write
' command from the SELECT, and push the row with Update. Delete passes a DELETE statement to
' SQLNative.ExecuteSql and returns its result.
Imports System.Web
Imports System.Data.SqlClient

Public Class pref_bill_label
    ''' <summary>
    ''' Each insert or update call rebuilds the adapter, data set and builder, so they hold only the
    ''' last such call's state. The property fields below persist across calls, so one instance can
    ''' insert and later update with the same values.
    ''' </summary>
    Private _ds_pref_bill_label As DataSet
    Private _da_pref_bill_label As SqlDataAdapter
    Private _cmdBuilder As SqlCommandBuilder
    Private _paramname As String
    Private _paramvalue As String
    ''' <summary>
    ''' Nullable so that "never set" can be told apart from a set zero; the public property hides
    ''' this by reading an unset value as 0.
    ''' </summary>
    Private _ol_client_id As Nullable(Of Integer)
    Private _description As String
    Private _display_label As String
    ''' <summary>
    ''' A default Guid here means unset and keeps the column out of inserts and updates.
    ''' </summary>
    Private _pref_bill_label_id As Guid
    Private _rep_section As String
    Private _sort_order As Nullable(Of Integer)
    Private _shuffle As Nullable(Of Integer)

    Public Sub New()
        ' Starts every field in the unset state that the insert and update methods test for.
        fpSetVariableToNothing()
    End Sub
    Public Property paramname() As String
        Get
            Return _paramname
        End Get
        Set(ByVal Value As String)
            _paramname = Value
        End Set
    End Property
    Public Property paramvalue() As String
        Get
            Return _paramvalue
        End Get
        Set(ByVal Value As String)
            _paramvalue = Value
        End Set
    End Property
    Public Property ol_client_id() As Integer
        Get
            Return _ol_client_id.GetValueOrDefault()
        End Get
        Set(ByVal Value As Integer)
            _ol_client_id = Value
        End Set
    End Property
    Public Property description() As String
        Get
            Return _description
        End Get
        Set(ByVal Value As String)
            _description = Value
        End Set
    End Property
    Public Property display_label() As String
        Get
            Return _display_label
        End Get
        Set(ByVal Value As String)
            _display_label = Value
        End Set
    End Property
    Public Property pref_bill_label_id() As Guid
        Get
            Return _pref_bill_label_id
        End Get
        Set(ByVal Value As Guid)
            _pref_bill_label_id = Value
        End Set
    End Property
    Public Property rep_section() As String
        Get
            Return _rep_section
        End Get
        Set(ByVal Value As String)
            _rep_section = Value
        End Set
    End Property
    Public Property sort_order() As Integer
        Get
            Return _sort_order.GetValueOrDefault()
        End Get
        Set(ByVal Value As Integer)
            _sort_order = Value
        End Set
    End Property
    Public Property shuffle() As Integer
        Get
            Return _shuffle.GetValueOrDefault()
        End Get
        Set(ByVal Value As Integer)
            _shuffle = Value
        End Set
    End Property

    Private Sub fpSetVariableToNothing()
        _paramname = Nothing
        _paramvalue = Nothing
        _ol_client_id = Nothing
        _description = Nothing
        _display_label = Nothing
        _pref_bill_label_id = Nothing
        _rep_section = Nothing
        _sort_order = Nothing
        _shuffle = Nothing
    End Sub
    Public Function Insert_pref_bill_label() As Boolean
        ' WHERE 1=2 matches no row, so Fill loads only the column schema. That gives NewRow the
        ' table's columns and lets the command builder produce an INSERT without reading any data.
        _da_pref_bill_label = New SqlDataAdapter("SELECT * FROM pref_bill_label WHERE 1=2;", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_pref_bill_label = New DataSet
        _da_pref_bill_label.Fill(_ds_pref_bill_label)
        ' The builder attaches to the adapter and generates the INSERT that Update uses below,
        ' based on the SELECT's schema.
        _cmdBuilder = New SqlCommandBuilder(_da_pref_bill_label)
        Dim drCurrent As DataRow
        ' Left at its default value, this is the marker that the Guid checks compare against.
        Dim guidEmptyBox As Guid

        drCurrent = _ds_pref_bill_label.Tables(0).NewRow
        drCurrent.BeginEdit()
        ' Each column is written only when its field was set; the rest stay DBNull in the new row.
        ' Example: with only description and sort_order = 3 set, just those two columns get
        ' values.
        If _paramname IsNot Nothing Then drCurrent("paramname") = _paramname
        If _paramvalue IsNot Nothing Then drCurrent("paramvalue") = _paramvalue
        If _ol_client_id.HasValue = True Then drCurrent("ol_client_id") = _ol_client_id
        If _description IsNot Nothing Then drCurrent("description") = _description
        If _display_label IsNot Nothing Then drCurrent("display_label") = _display_label
        If _pref_bill_label_id <> guidEmptyBox Then drCurrent("pref_bill_label_id") = _pref_bill_label_id
        If _rep_section IsNot Nothing Then drCurrent("rep_section") = _rep_section
        If _sort_order.HasValue = True Then drCurrent("sort_order") = _sort_order
        If _shuffle.HasValue = True Then drCurrent("shuffle") = _shuffle
        drCurrent.EndEdit()
        _ds_pref_bill_label.Tables(0).Rows.Add(drCurrent)
        ' Sends the added row as one INSERT. Database errors surface as exceptions, since True is
        ' returned whenever this line completes.
        _da_pref_bill_label.Update(_ds_pref_bill_label)
        Return True
    End Function
    Public Function Update_pref_bill_label(ByVal p_id As Guid) As Boolean
        ' Loads the existing row by its id. The command builder needs a primary key or unique
        ' column on this table to generate the UPDATE.
        _da_pref_bill_label = New SqlDataAdapter("SELECT * FROM pref_bill_label WHERE pref_bill_label_id = '" & p_id.ToString & "';", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_pref_bill_label = New DataSet
        _da_pref_bill_label.Fill(_ds_pref_bill_label)
        _cmdBuilder = New SqlCommandBuilder(_da_pref_bill_label)
        Dim drCurrent As DataRow
        Dim guidEmptyBox As Guid

        ' No matching row means there is nothing to change, and this is reported as False instead
        ' of an exception.
        If _ds_pref_bill_label.Tables(0).Rows.Count = 0 Then
            Return False
        End If
        drCurrent = _ds_pref_bill_label.Tables(0).Rows(0)
        drCurrent.BeginEdit()
        ' Only set fields overwrite the stored values; unset ones keep what the row already holds,
        ' so this method cannot write NULL into a column. A sort_order set to 0 does count as set
        ' and stores 0.
        If _paramname IsNot Nothing Then drCurrent("paramname") = _paramname
        If _paramvalue IsNot Nothing Then drCurrent("paramvalue") = _paramvalue
        If _ol_client_id.HasValue = True Then drCurrent("ol_client_id") = _ol_client_id
        If _description IsNot Nothing Then drCurrent("description") = _description
        If _display_label IsNot Nothing Then drCurrent("display_label") = _display_label
        ' A non-default id here replaces the row's key value itself.
        If _pref_bill_label_id <> guidEmptyBox Then drCurrent("pref_bill_label_id") = _pref_bill_label_id
        If _rep_section IsNot Nothing Then drCurrent("rep_section") = _rep_section
        If _sort_order.HasValue = True Then drCurrent("sort_order") = _sort_order
        If _shuffle.HasValue = True Then drCurrent("shuffle") = _shuffle
        drCurrent.EndEdit()
        _da_pref_bill_label.Update(_ds_pref_bill_label)
        Return True
    End Function
    Public Function Delete_pref_bill_label(ByVal p_id As Guid) As Boolean
        ' Guid.ToString gives the hyphenated form, which is quoted here as a SQL string literal.
        Dim strSQL As String = "DELETE FROM pref_bill_label WHERE pref_bill_label_id = '" & p_id.ToString & "';"
        Dim objSQL As New SQLNative
        ' The boolean from ExecuteSql is returned as is.
        If objSQL.ExecuteSql(strSQL, False) Then
            Return True
        Else
            Return False
        End If
    End Function
End Class
