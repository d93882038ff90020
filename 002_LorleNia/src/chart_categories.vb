' Maps one chart_categories row onto private fields and writes it back through ADO.NET. Callers
' set the properties they want stored, then call Insert_chart_categories for a new row or
' Update_chart_categories with a row id. Each of these builds its own adapter on the session
' connection and copies into the row only the fields that have been given values.
' Delete_chart_categories skips the adapter and runs a plain DELETE statement through SQLNative.
' The nullable fields stay Nothing until a setter runs, and that is what marks a column as unset.
Imports System.Data.SqlClient
Imports System.Web


Public Class chart_categories

    Private _ds_chart_categories As DataSet
    Private _da_chart_categories As SqlDataAdapter
    Private _cmdBuilder As SqlCommandBuilder

    Private _chart_category_id As Guid
    Private _name As String
    ''' <summary>
    ''' Nullable so that an unset value can be told apart from 0. The Integer property below wraps
    ''' it, and its setter always stores a value.
    ''' </summary>
    Private _sort_order As Integer?
    Private _shuffle As Integer?
    Private _ol_client_id As Integer?
    Private _flag_system As Integer?

    Public Sub New()
        ' Call init routine. This clears variables
        fpSetVariableToNothing()
    End Sub

    Public Property chart_category_id() As Guid
        Get
            Return _chart_category_id
        End Get
        Set(value As Guid)
            _chart_category_id = value
        End Set
    End Property

    Public Property name() As String
        Get
            Return _name
        End Get
        Set(value As String)
            _name = value
        End Set
    End Property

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

    Public Property ol_client_id() As Integer
        Get
            Return _ol_client_id
        End Get
        Set(value As Integer)
            _ol_client_id = value
        End Set
    End Property

    Public Property flag_system() As Integer
        Get
            Return _flag_system
        End Get
        Set(value As Integer)
            _flag_system = value
        End Set
    End Property

    ''' <summary>
    ''' Called from the constructor, this leaves every field unset. The Guid becomes Guid.Empty, and
    ''' the nullable and String fields become Nothing, so Insert and Update write none of them until
    ''' a property is set.
    ''' </summary>
    Private Sub fpSetVariableToNothing()
        ' This Sub simply sets all the variables to Nothing
        _chart_category_id = Nothing
        _name = Nothing
        _sort_order = Nothing
        _shuffle = Nothing
        _ol_client_id = Nothing
        _flag_system = Nothing

    End Sub

    ''' <summary>
    ''' Returns True once the adapter's Update has run; a database error comes out as an exception
    ''' from Fill or Update, not as False. The connection is read from the session key cnGlobal, so
    ''' a current HttpContext with session state is required.
    ''' </summary>
    Public Function Insert_chart_categories() As Boolean
        'Inserts a new record, using the data provided when the object was instantiated.
        _da_chart_categories = New SqlDataAdapter("SELECT * FROM chart_categories WHERE 1=2;", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_chart_categories = New DataSet
        ' The WHERE 1=2 query matches no rows, so Fill brings in only the table's columns. NewRow
        ' then has the right schema, and the command builder derives the INSERT from this SELECT
        ' when Update runs.
        _da_chart_categories.Fill(_ds_chart_categories)
        _cmdBuilder = New SqlCommandBuilder(_da_chart_categories)

        Dim newRow As DataRow = _ds_chart_categories.Tables(0).NewRow
        newRow.BeginEdit()
        ' Comparing a Guid with Nothing tests for Guid.Empty, so an empty id is not written. For
        ' the other fields, Is Nothing tests whether a setter ever ran. Columns not assigned here
        ' keep the new row's defaults.
        If Not _chart_category_id = Nothing Then newRow("chart_category_id") = _chart_category_id
        If Not _name Is Nothing Then newRow("name") = _name
        If Not _sort_order Is Nothing Then newRow("sort_order") = _sort_order
        If Not _shuffle Is Nothing Then newRow("shuffle") = _shuffle
        If Not _ol_client_id Is Nothing Then newRow("ol_client_id") = _ol_client_id
        If Not _flag_system Is Nothing Then newRow("flag_system") = _flag_system
        newRow.EndEdit()
        _ds_chart_categories.Tables(0).Rows.Add(newRow)
        _da_chart_categories.Update(_ds_chart_categories)

        Return True
    End Function

    ''' <summary>
    ''' Returns False without writing when no row has chart_category_id p_id. Otherwise only the
    ''' first row returned is edited, and fields still unset keep their stored values. A non-empty
    ''' chart_category_id is written into the row too, so the row's id can be changed this way.
    ''' </summary>
    Public Function Update_chart_categories(ByVal p_id As Guid) As Boolean
        'Updates an existing row, using the unique identifier of p_id, using the properties which have been set for this object.
        _da_chart_categories = New SqlDataAdapter("SELECT * FROM chart_categories WHERE chart_category_id = '" & p_id.ToString & "';", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_chart_categories = New DataSet
        _da_chart_categories.Fill(_ds_chart_categories)
        _cmdBuilder = New SqlCommandBuilder(_da_chart_categories)

        If _ds_chart_categories.Tables(0).Rows.Count = 0 Then
            Return False
        Else
            Dim newRow As DataRow = _ds_chart_categories.Tables(0).Rows(0)
            newRow.BeginEdit()
            If Not _chart_category_id = Nothing Then newRow("chart_category_id") = _chart_category_id
            If Not _name Is Nothing Then newRow("name") = _name
            If Not _sort_order Is Nothing Then newRow("sort_order") = _sort_order
            If Not _shuffle Is Nothing Then newRow("shuffle") = _shuffle
            If Not _ol_client_id Is Nothing Then newRow("ol_client_id") = _ol_client_id
            If Not _flag_system Is Nothing Then newRow("flag_system") = _flag_system
            newRow.EndEdit()
            _da_chart_categories.Update(_ds_chart_categories)
            Return True
        End If
    End Function

    Public Function Delete_chart_categories(ByVal p_id As Guid) As Boolean
        'Deletes an existing row, using the unique identifier of p_id.
        Dim p_sSQL As String
        ' p_id.ToString gives the hyphenated Guid text, which is quoted here as a string literal
        ' for the comparison.
        p_sSQL = "DELETE FROM chart_categories WHERE chart_category_id = '" & p_id.ToString & "';"


        Dim objData As New SQLNative
        ' The result is passed straight back from SQLNative.ExecuteSql, and this method adds no
        ' check of its own.
        Return objData.ExecuteSql(p_sSQL, False)

    End Function

End Class
