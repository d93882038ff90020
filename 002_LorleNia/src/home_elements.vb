' Maps one row of the home_elements table to an object. Each element carries a home_id, a
' chart_id, a master_item_id and ordering values. Callers fill the properties and call
' Insert_home_elements to add a row, or Update_home_elements to change the row whose
' home_element_id matches. Both load schema or data with a SqlDataAdapter over the session
' connection cnGlobal and copy across only the fields that hold a value. Delete_home_elements
' removes one element by its id, and Delete_home_elements_by_home_id removes all elements of one
' home, each through a DELETE sent by SQLNative.
Imports System.Web
Imports System.Data.SqlClient
Public Class home_elements
#Region "Member Variables"
    ''' <summary>
    ''' Recreated on each insert or update. The command builder attaches to this adapter, so the
    ''' adapter's Update can build the INSERT or UPDATE from the SELECT text.
    ''' </summary>
    Private _ds_home_elements As DataSet
    Private _da_home_elements As SqlDataAdapter
    Private _cmdBuilder As SqlCommandBuilder
    '----------------------------------------------
    Private _home_element_id As Guid
    Private _element_name As String
    Private _element_desc As String
    Private _element_form_name As String
    Private _element_type As String
    Private _chart_id As Guid
    Private _home_id As Guid
    ''' <summary>
    ''' sort_order and shuffle are nullable so that 0 can be told apart from unset.
    ''' </summary>
    Private _sort_order As Integer?
    Private _shuffle As Integer?
    ''' <summary>
    ''' element_form_id is a String, unlike the Guid ids around it, so the save methods test it with
    ''' IsNot Nothing rather than against Guid.Empty.
    ''' </summary>
    Private _element_form_id As String
    Private _master_item_id As Guid

#End Region
#Region "Constructor"
    ''' <summary>
    ''' Clears all fields, so a new instance counts as having nothing set and writes no columns
    ''' until properties are assigned.
    ''' </summary>
    Public Sub New()
        fpSetVariableToNothing()
    End Sub
#End Region
#Region "Public Properties"
    Public Property home_element_id() As Guid
        Get
            Return _home_element_id
        End Get
        Set(value As Guid)
            _home_element_id = value
        End Set
    End Property
    Public Property element_name() As String
        Get
            Return _element_name
        End Get
        Set(value As String)
            _element_name = value
        End Set
    End Property
    Public Property element_desc() As String
        Get
            Return _element_desc
        End Get
        Set(value As String)
            _element_desc = value
        End Set
    End Property
    Public Property element_form_name() As String
        Get
            Return _element_form_name
        End Get
        Set(value As String)
            _element_form_name = value
        End Set
    End Property
    Public Property element_type() As String
        Get
            Return _element_type
        End Get
        Set(value As String)
            _element_type = value
        End Set
    End Property
    Public Property chart_id() As Guid
        Get
            Return _chart_id
        End Get
        Set(value As Guid)
            _chart_id = value
        End Set
    End Property
    Public Property home_id() As Guid
        Get
            Return _home_id
        End Get
        Set(value As Guid)
            _home_id = value
        End Set
    End Property
    ''' <summary>
    ''' Backed by Integer?. Assigning sort_order = 0 makes 0 get written, whereas a sort_order that
    ''' was never assigned leaves the column alone.
    ''' </summary>
    Public Property sort_order() As Integer
        Get
            Return _sort_order
        End Get
        Set(value As Integer)
            _sort_order = value
        End Set
    End Property
    Public Property shuffle() As Integer
        Get
            Return _shuffle
        End Get
        Set(value As Integer)
            _shuffle = value
        End Set
    End Property
    Public Property element_form_id() As String
        Get
            Return _element_form_id
        End Get
        Set(value As String)
            _element_form_id = value
        End Set
    End Property
    Public Property master_item_id() As Guid
        Get
            Return _master_item_id
        End Get
        Set(value As Guid)
            _master_item_id = value
        End Set
    End Property
#End Region
#Region "Public Functions"
    ''' <summary>
    ''' Puts each field into the state the save methods skip: Guid.Empty for the four Guid ids,
    ''' Nothing for the strings and for the two Integer? fields.
    ''' </summary>
    Private Sub fpSetVariableToNothing()
        '---------------------------------------------------
        _home_element_id = Nothing
        _element_name = Nothing
        _element_desc = Nothing
        _element_form_name = Nothing
        _element_type = Nothing
        _chart_id = Nothing
        _home_id = Nothing
        _sort_order = Nothing
        _shuffle = Nothing
        _element_form_id = Nothing
        _master_item_id = Nothing
    End Sub
    Public Function Insert_home_elements() As Boolean
        Dim cn As SqlConnection
        '---------------------------------------------------
        cn = HttpContext.Current.Session("cnGlobal")
        ' Selects nothing on purpose (1=2), so Fill returns only the column layout that NewRow
        ' needs.
        _da_home_elements = New SqlDataAdapter("SELECT * FROM home_elements WHERE 1=2;", cn)
        _ds_home_elements = New DataSet
        _da_home_elements.Fill(_ds_home_elements)
        ' Generates the INSERT from the adapter's SELECT, so it has to exist before Update is
        ' called.
        _cmdBuilder = New SqlCommandBuilder(_da_home_elements)
        Dim drCurrent As DataRow = _ds_home_elements.Tables(0).NewRow
        'Save to Database
        drCurrent.BeginEdit()
        ' Each Guid id is written only when it differs from Guid.Empty. For example, with home_id
        ' set and chart_id never assigned, the row gets home_id, and chart_id is left to the
        ' table.
        If _home_element_id <> Nothing Then drCurrent("home_element_id") = _home_element_id
        If _element_name IsNot Nothing Then drCurrent("element_name") = _element_name
        If _element_desc IsNot Nothing Then drCurrent("element_desc") = _element_desc
        If _element_form_name IsNot Nothing Then drCurrent("element_form_name") = _element_form_name
        If _element_type IsNot Nothing Then drCurrent("element_type") = _element_type
        If _chart_id <> Nothing Then drCurrent("chart_id") = _chart_id
        If _home_id <> Nothing Then drCurrent("home_id") = _home_id
        If _sort_order IsNot Nothing Then drCurrent("sort_order") = _sort_order
        If _shuffle IsNot Nothing Then drCurrent("shuffle") = _shuffle
        If _element_form_id IsNot Nothing Then drCurrent("element_form_id") = _element_form_id
        If _master_item_id <> Nothing Then drCurrent("master_item_id") = _master_item_id
        drCurrent.EndEdit()
        _ds_home_elements.Tables(0).Rows.Add(drCurrent)
        ' Inserts the one added row. Exceptions are not caught, so a failed insert surfaces as an
        ' exception rather than as False.
        _da_home_elements.Update(_ds_home_elements)
        'Success
        Insert_home_elements = True
    End Function
    Public Function Update_home_elements(ByVal p_id As Guid) As Boolean
        Dim cn As SqlConnection
        Dim drCurrent As DataRow
        '----------------------------------------------------------------------------------------------------------
        cn = HttpContext.Current.Session("cnGlobal")
        ' Loads the element to change. The command builder derives the UPDATE from this SELECT, so
        ' the table's key columns must be in the result.
        _da_home_elements = New SqlDataAdapter("SELECT * FROM home_elements WHERE home_element_id = '" & p_id.ToString & "';", cn)
        _ds_home_elements = New DataSet
        _da_home_elements.Fill(_ds_home_elements)
        _cmdBuilder = New SqlCommandBuilder(_da_home_elements)

        ' Zero rows means no element has that id. The function returns False and nothing is
        ' written.
        If _ds_home_elements.Tables(0).Rows.Count = 0 Then
            'NO Record Found
            Update_home_elements = False
            Exit Function
        Else
            'Record is Found - Update it
            drCurrent = _ds_home_elements.Tables(0).Rows(0)
        End If

        drCurrent.BeginEdit()
        ' A partial update: unset fields keep their stored values. Setting home_id moves the
        ' element to another home, and setting home_element_id to a value other than p_id changes
        ' the element's own key.
        If _home_element_id <> Nothing Then drCurrent("home_element_id") = _home_element_id
        If _element_name IsNot Nothing Then drCurrent("element_name") = _element_name
        If _element_desc IsNot Nothing Then drCurrent("element_desc") = _element_desc
        If _element_form_name IsNot Nothing Then drCurrent("element_form_name") = _element_form_name
        If _element_type IsNot Nothing Then drCurrent("element_type") = _element_type
        If _chart_id <> Nothing Then drCurrent("chart_id") = _chart_id
        If _home_id <> Nothing Then drCurrent("home_id") = _home_id
        If _sort_order IsNot Nothing Then drCurrent("sort_order") = _sort_order
        If _shuffle IsNot Nothing Then drCurrent("shuffle") = _shuffle
        If _element_form_id IsNot Nothing Then drCurrent("element_form_id") = _element_form_id
        If _master_item_id <> Nothing Then drCurrent("master_item_id") = _master_item_id
        drCurrent.EndEdit()
        ' Sends the changed row. True follows whenever Update returns without an exception.
        _da_home_elements.Update(_ds_home_elements)
        'Row was Updated and Value True was passed back
        Update_home_elements = True
    End Function
    ''' <summary>
    ''' Removes one element by id. The Boolean is True when SQLNative.ExecuteSql returns anything
    ''' other than 0.
    ''' </summary>
    Public Function Delete_home_elements(ByVal p_id As Guid) As Boolean
        Dim sSQL As String
        Dim cData As SQLNative
        '----------------------------------------------------------------------
        sSQL = "DELETE FROM home_elements WHERE home_element_id = '" & p_id.ToString & "';"
        cData = New SQLNative
        Delete_home_elements = cData.ExecuteSql(sSQL, False) <> 0
    End Function
    ''' <summary>
    ''' Removes all elements whose home_id is p_id, however many there are. The result follows the
    ''' same non-zero rule on ExecuteSql.
    ''' </summary>
    Public Function Delete_home_elements_by_home_id(ByVal p_id As Guid) As Boolean
        Dim sSQL As String
        Dim cData As SQLNative
        '----------------------------------------------------------------------
        sSQL = "DELETE FROM home_elements WHERE home_id = '" & p_id.ToString & "';"
        cData = New SQLNative
        Delete_home_elements_by_home_id = cData.ExecuteSql(sSQL, False) <> 0
    End Function

#End Region
End Class
