' Describes one parameter of a chart series: SQL text for a value list and a where clause, display
' names, ordering, and integer flags. All members are pass-through properties over private fields
' with language defaults, so a fresh instance has Nothing in every string and zero in every
' integer.
Option Strict Off


Public Class Chart_Series_Param

    ''' <summary>
    ''' Both valuelist_sqlValue and where_sqlValue hold SQL fragments as raw text; this class
    ''' neither checks nor combines them.
    ''' </summary>
    Public Property valuelist_sqlValue() As String
        Get
            Return valuelist_sql
        End Get
        Set(ByVal value As String)
            valuelist_sql = value
        End Set
    End Property
    Private valuelist_sql As String

    Public Property field_name_displayValue() As String
        Get
            Return field_name_display
        End Get
        Set(ByVal value As String)
            field_name_display = value
        End Set
    End Property
    Private field_name_display As String

    ''' <summary>
    ''' An integer only; no Chart_Series object is referenced, so any link to a series is made by
    ''' code that matches this number.
    ''' </summary>
    Public Property series_idValue() As Integer
        Get
            Return series_id
        End Get
        Set(ByVal value As Integer)
            series_id = value
        End Set
    End Property
    Private series_id As Integer

    ''' <summary>
    ''' Same name and type as on Chart_Series, but the two are separate fields with no link between
    ''' them.
    ''' </summary>
    Public Property sort_orderValue() As Integer
        Get
            Return sort_order
        End Get
        Set(ByVal value As Integer)
            sort_order = value
        End Set
    End Property
    Private sort_order As Integer


    Public Property shuffleValue() As Integer
        Get
            Return shuffle
        End Get
        Set(ByVal value As Integer)
            shuffle = value
        End Set
    End Property
    Private shuffle As Integer

    ''' <summary>
    ''' flag_useValue and flag_use_valuelistValue are separate integers; setting one does not affect
    ''' the other.
    ''' </summary>
    Public Property flag_useValue() As Integer
        Get
            Return flag_use
        End Get
        Set(ByVal value As Integer)
            flag_use = value
        End Set
    End Property
    Private flag_use As Integer

    Public Property ol_client_idValue() As Integer
        Get
            Return ol_client_id
        End Get
        Set(ByVal value As Integer)
            ol_client_id = value
        End Set
    End Property
    Private ol_client_id As Integer

    Public Property where_sqlValue() As String
        Get
            Return where_sql
        End Get
        Set(ByVal value As String)
            where_sql = value
        End Set
    End Property
    Private where_sql As String

    ''' <summary>
    ''' Held as a single string, not as a list of Chart_Series_Param_items objects.
    ''' </summary>
    Public Property clc_param_itemsValue() As String
        Get
            Return clc_param_items
        End Get
        Set(ByVal value As String)
            clc_param_items = value
        End Set
    End Property
    Private clc_param_items As String

    Public Property flag_use_valuelistValue() As Integer
        Get
            Return flag_use_valuelist
        End Get
        Set(ByVal value As Integer)
            flag_use_valuelist = value
        End Set
    End Property
    Private flag_use_valuelist As Integer

    Public Property valuelist_nameValue() As String
        Get
            Return valuelist_name
        End Get
        Set(ByVal value As String)
            valuelist_name = value
        End Set
    End Property
    Private valuelist_name As String

    ''' <summary>
    ''' Two independent integers; nothing here ties the master flag to the plain one.
    ''' </summary>
    Public Property flag_project_keyValue() As Integer
        Get
            Return flag_project_key
        End Get
        Set(ByVal value As Integer)
            flag_project_key = value
        End Set
    End Property
    Private flag_project_key As Integer

    Public Property flag_project_key_masterValue() As Integer
        Get
            Return flag_project_key_master
        End Get
        Set(ByVal value As Integer)
            flag_project_key_master = value
        End Set
    End Property
    Private flag_project_key_master As Integer

End Class
