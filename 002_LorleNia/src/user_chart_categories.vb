' Holds one user_chart_categories row, which links a user to a chart category, and writes it
' through ADO.NET. Callers set properties, then call Insert_user_chart_categories or
' Update_user_chart_categories. Both build an adapter on the session connection cnGlobal and copy
' only the fields that have values. The two delete methods run plain DELETE statements through
' SQLNative: one removes a row by its own id, and the other removes every link to a given chart
' category.
Imports System.Data.SqlClient
Imports System.Web

Public Class user_chart_categories

    Private _ds_user_chart_categories As DataSet
    Private _da_user_chart_categories As SqlDataAdapter
    Private _cmdBuilder As SqlCommandBuilder

    ''' <summary>
    ''' Three of the four fields are Guids, which cannot hold Nothing. For these, the code treats
    ''' Guid.Empty, the value Nothing gives a Guid, as unset.
    ''' </summary>
    Private _user_chart_categorie_id As Guid
    Private _user_id As Guid
    Private _ol_client_id As Integer?
    Private _chart_category_id As Guid

    Public Sub New()
        ' Call init routine. This clears variables
        fpSetVariableToNothing()
    End Sub

    Public Property user_chart_categorie_id() As Guid
        Get
            Return _user_chart_categorie_id
        End Get
        Set(value As Guid)
            _user_chart_categorie_id = value
        End Set
    End Property

    Public Property user_id() As Guid
        Get
            Return _user_id
        End Get
        Set(value As Guid)
            _user_id = value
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

    Public Property chart_category_id() As Guid
        Get
            Return _chart_category_id
        End Get
        Set(value As Guid)
            _chart_category_id = value
        End Set
    End Property

    ''' <summary>
    ''' Called only from the constructor, this leaves each Guid at Guid.Empty and ol_client_id at
    ''' Nothing. A fresh object therefore writes no columns until its properties are set.
    ''' </summary>
    Private Sub fpSetVariableToNothing()
        ' This Sub simply sets all the variables to Nothing
        _user_chart_categorie_id = Nothing
        _user_id = Nothing
        _ol_client_id = Nothing
        _chart_category_id = Nothing

    End Sub

    ''' <summary>
    ''' Returns True after Update; errors come out as exceptions. The 1=2 query loads the column
    ''' layout without any rows, so NewRow matches the table and SqlCommandBuilder can build the
    ''' INSERT from that SELECT.
    ''' </summary>
    Public Function Insert_user_chart_categories() As Boolean
        'Inserts a new record, using the data provided when the object was instantiated.
        _da_user_chart_categories = New SqlDataAdapter("SELECT * FROM user_chart_categories WHERE 1=2;", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_user_chart_categories = New DataSet
        _da_user_chart_categories.Fill(_ds_user_chart_categories)
        _cmdBuilder = New SqlCommandBuilder(_da_user_chart_categories)

        Dim newRow As DataRow = _ds_user_chart_categories.Tables(0).NewRow
        newRow.BeginEdit()
        ' Each Guid is written only when it is not Guid.Empty, and ol_client_id only once its
        ' setter has run. For example, if only user_id and chart_category_id are set, the row is
        ' inserted with user_chart_categorie_id and ol_client_id left at the row's defaults.
        If Not _user_chart_categorie_id = Nothing Then newRow("user_chart_categorie_id") = _user_chart_categorie_id
        If Not _user_id = Nothing Then newRow("user_id") = _user_id
        If Not _ol_client_id Is Nothing Then newRow("ol_client_id") = _ol_client_id
        If Not _chart_category_id = Nothing Then newRow("chart_category_id") = _chart_category_id
        newRow.EndEdit()
        _ds_user_chart_categories.Tables(0).Rows.Add(newRow)
        _da_user_chart_categories.Update(_ds_user_chart_categories)

        Return True
    End Function

    ''' <summary>
    ''' Looks the row up by user_chart_categorie_id. When nothing matches, it returns False and
    ''' writes nothing; otherwise it edits the first row in place, and fields still unset keep their
    ''' stored values.
    ''' </summary>
    Public Function Update_user_chart_categories(ByVal p_id As Guid) As Boolean
        'Updates an existing row, using the unique identifier of p_id, using the properties which have been set for this object.
        _da_user_chart_categories = New SqlDataAdapter("SELECT * FROM user_chart_categories WHERE user_chart_categorie_id = '" & p_id.ToString & "';", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_user_chart_categories = New DataSet
        _da_user_chart_categories.Fill(_ds_user_chart_categories)
        _cmdBuilder = New SqlCommandBuilder(_da_user_chart_categories)

        If _ds_user_chart_categories.Tables(0).Rows.Count = 0 Then
            Return False
        Else
            Dim newRow As DataRow = _ds_user_chart_categories.Tables(0).Rows(0)
            newRow.BeginEdit()
            ' Only non-empty values overwrite the row, and DBNull is never assigned, so an update
            ' cannot set a column back to null.
            If Not _user_chart_categorie_id = Nothing Then newRow("user_chart_categorie_id") = _user_chart_categorie_id
            If Not _user_id = Nothing Then newRow("user_id") = _user_id
            If Not _ol_client_id Is Nothing Then newRow("ol_client_id") = _ol_client_id
            If Not _chart_category_id = Nothing Then newRow("chart_category_id") = _chart_category_id
            newRow.EndEdit()
            _da_user_chart_categories.Update(_ds_user_chart_categories)
            Return True
        End If
    End Function

    Public Function Delete_user_chart_categories(ByVal p_id As Guid) As Boolean
        'Deletes an existing row, using the unique identifier of p_id.
        Dim p_sSQL As String
        p_sSQL = "DELETE FROM user_chart_categories WHERE user_chart_categorie_id = '" & p_id.ToString & "';"


        Dim objData As New SQLNative
        ' The result comes unchanged from SQLNative.ExecuteSql.
        Return objData.ExecuteSql(p_sSQL, False)

    End Function

    ''' <summary>
    ''' Matches on chart_category_id rather than the row's own id, so zero, one or many rows may be
    ''' removed, whatever user they belong to.
    ''' </summary>
    Public Function Delete_user_chart_categories_by_chart_category_id(ByVal p_id As Guid) As Boolean
        'Deletes the rows of the chart category p_id.
        Dim p_sSQL As String
        p_sSQL = "DELETE FROM user_chart_categories WHERE chart_category_id = '" & p_id.ToString & "';"


        Dim objData As New SQLNative
        Return objData.ExecuteSql(p_sSQL, False)

    End Function
End Class
