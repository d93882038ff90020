' Holds one submittal record in memory as a set of properties and writes it to the submittal
' table: as a new row, as changes to an existing row found by its id, or by deleting rows. Callers
' fill the properties first and then call a write method, which reads them without changing them.
' Insert and Update share one pattern: a SqlDataAdapter on the session connection loads a DataSet,
' a SqlCommandBuilder derives the write command, one row is filled from the set properties and the
' adapter pushes it. Deletes instead send a plain DELETE statement through SQLNative.
Imports System
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Web

''' <summary>
''' Each Insert or Update call creates a fresh adapter, DataSet and command builder and stores them
''' in the instance fields, replacing those of the previous call.
''' </summary>
Public Class submittal
	
#Region "properties"
	' declare fields
	Private _submittal_id As Guid 
	''' <summary>
	''' Nullable and String fields use Nothing to mean not set. Insert and Update skip such fields,
	''' so a value left Nothing is never written to the row.
	''' </summary>
	Private _ol_client_id As Nullable(Of Int16)
	Private _event_id As Nullable(Of Long)
	Private _create_date As Nullable(Of DateTime)
	Private _csi_nr As String
	Private _color_selected As String
	Private _material_selected As String
	Private _date_returned As Nullable(Of DateTime)
	Private _date_referred As Nullable(Of DateTime)
	Private _date_returned_to_gc As Nullable(Of DateTime)
	Private _nr_copies_rcvd As Nullable(Of Int16)
	Private _nr_copies_returned As Nullable(Of Int16)
	Private _nr_copies_referred As Nullable(Of Int16)
	Private _nr_copies_returned_to_gc As Nullable(Of Int16)
	Private _planned_submittal_date As Nullable(Of DateTime)
	''' <summary>
	''' Guid fields have no Nothing state, so Guid.Empty, their default, is what Insert and Update
	''' treat as not set and skip.
	''' </summary>
	Private _user_id As Guid
	Private _referred_to As String
	Private _comments As String
	Private _submittal_nr As String
	Private _modify_date As Nullable(Of DateTime)
	Private _status_date As Nullable(Of DateTime)
    Private _submittal_type_id As Guid
	Private _created_by_id As Guid 
	Private _modified_by_id As Guid 
	Private _clc_event_date As Nullable(Of DateTime)
	Private _clc_project_name As String
	Private _status_id As Guid
	Private _clc_project_number As String
	Private _clc_contact_name As String
	Private _clc_project_name_full As String
	Private _clc_event_description As String
	Private _responsible_user_id As Guid
	Private _submitted_by As String
	
	''' <summary>
	''' Update writes this too when it is set, so giving it an id other than the one passed to
	''' Update overwrites the key column of the fetched row.
	''' </summary>
	Public Property submittal_id() As Guid
		Get
			Return _submittal_id
		End Get
		Set(ByVal Value As Guid)
			_submittal_id = Value
		End Set
	End Property	

	Public Property ol_client_id() As Nullable(Of Int16)
		Get
			Return _ol_client_id
		End Get
		Set(ByVal Value As Nullable(Of Int16))
			_ol_client_id = Value
		End Set
	End Property	

	Public Property event_id() As Nullable(Of Long)
		Get
			Return _event_id
		End Get
		Set(ByVal Value As Nullable(Of Long))
			_event_id = Value
		End Set
	End Property	

	Public Property create_date() As Nullable(Of DateTime)
		Get
			Return _create_date
		End Get
		Set(ByVal Value As Nullable(Of DateTime))
			_create_date = Value
		End Set
	End Property	

	Public Property csi_nr() As String
		Get
			Return _csi_nr
		End Get
		Set(ByVal Value As String)
			_csi_nr = Value
		End Set
	End Property	

	Public Property color_selected() As String
		Get
			Return _color_selected
		End Get
		Set(ByVal Value As String)
			_color_selected = Value
		End Set
	End Property	

	Public Property material_selected() As String
		Get
			Return _material_selected
		End Get
		Set(ByVal Value As String)
			_material_selected = Value
		End Set
	End Property	

	Public Property date_returned() As Nullable(Of DateTime)
		Get
			Return _date_returned
		End Get
		Set(ByVal Value As Nullable(Of DateTime))
			_date_returned = Value
		End Set
	End Property	

	Public Property date_referred() As Nullable(Of DateTime)
		Get
			Return _date_referred
		End Get
		Set(ByVal Value As Nullable(Of DateTime))
			_date_referred = Value
		End Set
	End Property	

	Public Property date_returned_to_gc() As Nullable(Of DateTime)
		Get
			Return _date_returned_to_gc
		End Get
		Set(ByVal Value As Nullable(Of DateTime))
			_date_returned_to_gc = Value
		End Set
	End Property	

	''' <summary>
	''' The copy counts are Int16, so a count must fit in -32768 to 32767 to be held here at all.
	''' </summary>
	Public Property nr_copies_rcvd() As Nullable(Of Int16)
		Get
			Return _nr_copies_rcvd
		End Get
		Set(ByVal Value As Nullable(Of Int16))
			_nr_copies_rcvd = Value
		End Set
	End Property	

	Public Property nr_copies_returned() As Nullable(Of Int16)
		Get
			Return _nr_copies_returned
		End Get
		Set(ByVal Value As Nullable(Of Int16))
			_nr_copies_returned = Value
		End Set
	End Property	

	Public Property nr_copies_referred() As Nullable(Of Int16)
		Get
			Return _nr_copies_referred
		End Get
		Set(ByVal Value As Nullable(Of Int16))
			_nr_copies_referred = Value
		End Set
	End Property	

	Public Property nr_copies_returned_to_gc() As Nullable(Of Int16)
		Get
			Return _nr_copies_returned_to_gc
		End Get
		Set(ByVal Value As Nullable(Of Int16))
			_nr_copies_returned_to_gc = Value
		End Set
	End Property	

	''' <summary>The date the submittal came in (001's submittal page sets it).</summary>
	Public Property received_date As Nullable(Of DateTime)

	Public Property planned_submittal_date() As Nullable(Of DateTime)
		Get
			Return _planned_submittal_date
		End Get
		Set(ByVal Value As Nullable(Of DateTime))
			_planned_submittal_date = Value
		End Set
	End Property	

	Public Property user_id() As Guid
		Get
			Return _user_id
		End Get
		Set(ByVal Value As Guid)
			_user_id = Value
		End Set
	End Property	

	Public Property referred_to() As String
		Get
			Return _referred_to
		End Get
		Set(ByVal Value As String)
			_referred_to = Value
		End Set
	End Property	

	Public Property comments() As String
		Get
			Return _comments
		End Get
		Set(ByVal Value As String)
			_comments = Value
		End Set
	End Property	

	Public Property submittal_nr() As String
		Get
			Return _submittal_nr
		End Get
		Set(ByVal Value As String)
			_submittal_nr = Value
		End Set
	End Property	

	Public Property modify_date() As Nullable(Of DateTime)
		Get
			Return _modify_date
		End Get
		Set(ByVal Value As Nullable(Of DateTime))
			_modify_date = Value
		End Set
	End Property	

	Public Property status_date() As Nullable(Of DateTime)
		Get
			Return _status_date
		End Get
		Set(ByVal Value As Nullable(Of DateTime))
			_status_date = Value
		End Set
	End Property	

	Public Property submittal_type_id() As Guid
		Get
			Return _submittal_type_id
		End Get
		Set(ByVal Value As Guid)
			_submittal_type_id = Value
		End Set
	End Property	

	Public Property created_by_id() As Guid
		Get
			Return _created_by_id
		End Get
		Set(ByVal Value As Guid)
			_created_by_id = Value
		End Set
	End Property	

	Public Property modified_by_id() As Guid
		Get
			Return _modified_by_id
		End Get
		Set(ByVal Value As Guid)
			_modified_by_id = Value
		End Set
	End Property	

	Public Property clc_event_date() As Nullable(Of DateTime)
		Get
			Return _clc_event_date
		End Get
		Set(ByVal Value As Nullable(Of DateTime))
			_clc_event_date = Value
		End Set
	End Property	

	Public Property clc_project_name() As String
		Get
			Return _clc_project_name
		End Get
		Set(ByVal Value As String)
			_clc_project_name = Value
		End Set
	End Property	

	Public Property status_id() As Guid
		Get
			Return _status_id
		End Get
		Set(ByVal Value As Guid)
			_status_id = Value
		End Set
	End Property	

	Public Property clc_project_number() As String
		Get
			Return _clc_project_number
		End Get
		Set(ByVal Value As String)
			_clc_project_number = Value
		End Set
	End Property	

	Public Property clc_contact_name() As String
		Get
			Return _clc_contact_name
		End Get
		Set(ByVal Value As String)
			_clc_contact_name = Value
		End Set
	End Property	

	Public Property clc_project_name_full() As String
		Get
			Return _clc_project_name_full
		End Get
		Set(ByVal Value As String)
			_clc_project_name_full = Value
		End Set
	End Property	

	Public Property clc_event_description() As String
		Get
			Return _clc_event_description
		End Get
		Set(ByVal Value As String)
			_clc_event_description = Value
		End Set
	End Property	

	Public Property responsible_user_id() As Guid
		Get
			Return _responsible_user_id
		End Get
		Set(ByVal Value As Guid)
			_responsible_user_id = Value
		End Set
	End Property	

	Public Property submitted_by() As String
		Get
			Return _submitted_by
		End Get
		Set(ByVal Value As String)
			_submitted_by = Value
		End Set
	End Property	
#End Region

#Region "methods"

    ' declare a DataSet
    Private _ds_submittal As DataSet
    'declare a DataAdapter
    Private _da_submittal As SqlDataAdapter
    'declare a command builder
    Private _cmdBuilder As SqlCommandBuilder
 
    ' INSERT
    Public Function Insert_submittal() As Boolean
        ' WHERE 1=2 matches no row, so Fill brings back only the table's columns; that empty table
        ' gives NewRow its column layout and gives SqlCommandBuilder the SELECT it derives the
        ' INSERT from. The connection is read from the session key cnGlobal, so this must run
        ' inside a web request whose session holds a SqlConnection there.
        _da_submittal = New SqlDataAdapter("SELECT * FROM submittal WHERE 1=2;", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_submittal = New DataSet
        ' Fill opens the connection itself if it is closed and closes it again afterwards.
        _da_submittal.Fill(_ds_submittal)
        ' The adapter has only a SELECT command; the builder supplies the INSERT that Update runs
        ' for an Added row, so it must be created before the Update call below.
        _cmdBuilder = New SqlCommandBuilder(_da_submittal)

        Dim _Row As DataRow

        ' NewRow gives a detached row with this table's columns; any column no guarded assignment
        ' below touches stays DBNull in it.
        _Row = _ds_submittal.Tables(0).NewRow
        _Row.BeginEdit()
        ' Every assignment below is guarded and copies a property only when it is set. Example:
        ' with comments = "approved" and status_id left at its default, the row gets comments
        ' while status_id stays DBNull.
        If Not submittal_id = System.Guid.Empty Then _Row("submittal_id") = submittal_id
        If Not ol_client_id Is Nothing Then
            ' Here the value goes into the row as its text form, while Update assigns the nullable
            ' Int16 itself.
            _Row("ol_client_id") = ol_client_id.ToString
        End If
        ' A Nullable that has a value is boxed as its underlying value, so the column receives a
        ' Long here and not a Nullable wrapper.
        If Not event_id Is Nothing Then _Row("event_id") = event_id
        If Not create_date Is Nothing Then _Row("create_date") = create_date
        If Not csi_nr Is Nothing Then _Row("csi_nr") = csi_nr
        ' Strings are skipped only when they are Nothing; any other string, even one of only
        ' spaces, is written as it stands.
        If Not color_selected Is Nothing Then _Row("color_selected") = color_selected
        If Not material_selected Is Nothing Then _Row("material_selected") = material_selected
        If Not date_returned Is Nothing Then _Row("date_returned") = date_returned
        If Not date_referred Is Nothing Then _Row("date_referred") = date_referred
        If Not date_returned_to_gc Is Nothing Then _Row("date_returned_to_gc") = date_returned_to_gc
        If Not nr_copies_rcvd Is Nothing Then _Row("nr_copies_rcvd") = nr_copies_rcvd
        If Not nr_copies_returned Is Nothing Then _Row("nr_copies_returned") = nr_copies_returned
        If Not nr_copies_referred Is Nothing Then _Row("nr_copies_referred") = nr_copies_referred
        If Not nr_copies_returned_to_gc Is Nothing Then _Row("nr_copies_returned_to_gc") = nr_copies_returned_to_gc
        If Not planned_submittal_date Is Nothing Then _Row("planned_submittal_date") = planned_submittal_date
        ' received_date is an auto-implemented property with no separate backing field, but it
        ' follows the same Nothing-means-skip rule.
        If Not received_date Is Nothing Then _Row("received_date") = received_date
        If Not user_id = System.Guid.Empty Then _Row("user_id") = user_id
        If Not referred_to Is Nothing Then _Row("referred_to") = referred_to
        If Not comments Is Nothing Then _Row("comments") = comments
        If Not submittal_nr Is Nothing Then _Row("submittal_nr") = submittal_nr
        If Not modify_date Is Nothing Then _Row("modify_date") = modify_date
        If Not status_date Is Nothing Then _Row("status_date") = status_date
        If Not submittal_type_id = System.Guid.Empty Then _Row("submittal_type_id") = submittal_type_id
        If Not created_by_id = System.Guid.Empty Then _Row("created_by_id") = created_by_id
        If Not modified_by_id = System.Guid.Empty Then _Row("modified_by_id") = modified_by_id
        If Not clc_event_date Is Nothing Then _Row("clc_event_date") = clc_event_date
        If Not clc_project_name Is Nothing Then _Row("clc_project_name") = clc_project_name
        If Not status_id = System.Guid.Empty Then _Row("status_id") = status_id
        If Not clc_project_number Is Nothing Then _Row("clc_project_number") = clc_project_number
        If Not clc_contact_name Is Nothing Then _Row("clc_contact_name") = clc_contact_name
        If Not clc_project_name_full Is Nothing Then _Row("clc_project_name_full") = clc_project_name_full
        If Not clc_event_description Is Nothing Then _Row("clc_event_description") = clc_event_description
        If Not responsible_user_id = System.Guid.Empty Then _Row("responsible_user_id") = responsible_user_id
        If Not submitted_by Is Nothing Then _Row("submitted_by") = submitted_by
        ' EndEdit commits the values proposed since BeginEdit, so the row holds them when it is
        ' added and pushed.
        _Row.EndEdit()
        ' Adding the row marks it Added, and that state is what makes the adapter's Update issue
        ' an INSERT for it.
        _ds_submittal.Tables(0).Rows.Add(_Row)
        ' Nothing here catches errors, so a database failure surfaces as an exception from Update.
        ' True is the only value this method returns.
        _da_submittal.Update(_ds_submittal)
        Return True
    End Function

    'UPDATE
    Public Function Update_submittal(ByVal p_id As Guid) As Boolean
        'Create New object
        _da_submittal = New SqlDataAdapter("SELECT * FROM submittal WHERE submittal_id = '" + p_id.ToString() + "';", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        ' The adapter above selects the rows whose submittal_id equals p_id. Only the first of
        ' them is edited below.
        _ds_submittal = New DataSet
        _da_submittal.Fill(_ds_submittal)
        ' The builder derives the UPDATE command from that SELECT. The adapter runs it for the
        ' modified row, so it must exist before the Update call.
        _cmdBuilder = New SqlCommandBuilder(_da_submittal)

        Dim _Row As System.Data.DataRow
        ' When no row has that id, nothing is written and False is returned. This is the only way
        ' the method returns False.
        If _ds_submittal.Tables(0).Rows.Count = 0 Then
            Return False
        Else
            ' Only set properties overwrite the fetched values, so this method cannot clear a
            ' column to NULL or to Guid.Empty. Example: with only status_id and status_date set,
            ' just those two columns change and all others keep their stored values.
            _Row = _ds_submittal.Tables(0).Rows(0)
            _Row.BeginEdit()
            If Not submittal_id = System.Guid.Empty Then _Row("submittal_id") = submittal_id
            If Not ol_client_id Is Nothing Then
                _Row("ol_client_id") = ol_client_id
            End If
            If Not event_id Is Nothing Then _Row("event_id") = event_id
            If Not create_date Is Nothing Then _Row("create_date") = create_date
            If Not csi_nr Is Nothing Then _Row("csi_nr") = csi_nr
            If Not color_selected Is Nothing Then _Row("color_selected") = color_selected
            If Not material_selected Is Nothing Then _Row("material_selected") = material_selected
            If Not date_returned Is Nothing Then _Row("date_returned") = date_returned
            If Not date_referred Is Nothing Then _Row("date_referred") = date_referred
            If Not date_returned_to_gc Is Nothing Then _Row("date_returned_to_gc") = date_returned_to_gc
            If Not nr_copies_rcvd Is Nothing Then _Row("nr_copies_rcvd") = nr_copies_rcvd
            If Not nr_copies_returned Is Nothing Then _Row("nr_copies_returned") = nr_copies_returned
            If Not nr_copies_referred Is Nothing Then _Row("nr_copies_referred") = nr_copies_referred
            If Not nr_copies_returned_to_gc Is Nothing Then _Row("nr_copies_returned_to_gc") = nr_copies_returned_to_gc
            If Not planned_submittal_date Is Nothing Then _Row("planned_submittal_date") = planned_submittal_date
        ' The same skip rule applies as in Insert: received_date is written only when it is not
        ' Nothing.
        If Not received_date Is Nothing Then _Row("received_date") = received_date
            If Not user_id = System.Guid.Empty Then _Row("user_id") = user_id
            If Not referred_to Is Nothing Then _Row("referred_to") = referred_to
            If Not comments Is Nothing Then _Row("comments") = comments
            If Not submittal_nr Is Nothing Then _Row("submittal_nr") = submittal_nr
            If Not modify_date Is Nothing Then _Row("modify_date") = modify_date
            If Not status_date Is Nothing Then _Row("status_date") = status_date
            If Not submittal_type_id = System.Guid.Empty Then _Row("submittal_type_id") = submittal_type_id
            If Not created_by_id = System.Guid.Empty Then _Row("created_by_id") = created_by_id
            If Not modified_by_id = System.Guid.Empty Then _Row("modified_by_id") = modified_by_id
            If Not clc_event_date Is Nothing Then _Row("clc_event_date") = clc_event_date
            If Not clc_project_name Is Nothing Then _Row("clc_project_name") = clc_project_name
            If Not status_id = System.Guid.Empty Then _Row("status_id") = status_id
            If Not clc_project_number Is Nothing Then _Row("clc_project_number") = clc_project_number
            If Not clc_contact_name Is Nothing Then _Row("clc_contact_name") = clc_contact_name
            If Not clc_project_name_full Is Nothing Then _Row("clc_project_name_full") = clc_project_name_full
            If Not clc_event_description Is Nothing Then _Row("clc_event_description") = clc_event_description
            If Not responsible_user_id = System.Guid.Empty Then _Row("responsible_user_id") = responsible_user_id
            If Not submitted_by Is Nothing Then _Row("submitted_by") = submitted_by
            ' EndEdit commits the proposed values so the adapter sees the row as modified when it
            ' pushes it.
            _Row.EndEdit()
            ' Errors from the generated UPDATE are not caught here and surface as exceptions from
            ' the adapter, not as a False result.
            _da_submittal.Update(_ds_submittal)
            Return True
        End If
    End Function

    'DELETE
    Public Function Delete_submittal(ByVal p_id As Guid) As Boolean

        Dim SQL As String
        ' The id is placed in the statement as the Guid's text inside quotes, and the statement
        ' removes every row with that submittal_id.
        SQL = "DELETE FROM submittal WHERE submittal_id = '" + p_id.ToString() + "';"

        Dim _Result As New SQLNative

        ' A result of 0 from ExecuteSql gives False and any other value gives True. What the
        ' second argument selects is decided inside SQLNative.
        If _Result.ExecuteSql(SQL, False) = 0 Then
            Return False
        Else
            Return True
        End If
    End Function

    'DELETE
    Public Function Delete_submittal(ByVal note_id As Guid, ByVal project_id As Guid) As Boolean

        Dim SQL As String
        ' This overload filters on note_id and project_id together, so only rows that match both
        ' ids are removed.
        SQL = "DELETE FROM submittal WHERE note_id = '" + note_id.ToString() + "' AND project_id='" + project_id.ToString() + "';"

        Dim _Result As New SQLNative

        ' The result follows the same rule as the single-id overload: 0 maps to False and anything
        ' else maps to True.
        If _Result.ExecuteSql(SQL, False) = 0 Then
            Return False
        Else
            Return True
        End If
    End Function
#End Region

End Class
