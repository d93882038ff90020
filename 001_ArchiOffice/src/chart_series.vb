' Carries the settings of one chart series: its label, colours, the SQL text that supplies its
' data, display and highlight options, and several integer flags. Each property is a plain
' pass-through to the private field declared right after it, so nothing is validated or derived.
' ol_client_idValue also appears on Chart_Series_Param, Chart_Series_Param_items and
' Charts_setting, and sort_orderValue and shuffleValue also appear on Chart_Series_Param.
Option Strict Off


Public Class Chart_Series

    ''' <summary>
    ''' Every field here starts at its language default, Nothing for strings and zero for integers,
    ''' so an unfilled series has no label and all its integer settings at 0.
    ''' </summary>
    Public Property series_labelValue() As String
        Get
            Return series_label
        End Get
        Set(ByVal value As String)
            series_label = value
        End Set
    End Property
    Private series_label As String

    ''' <summary>
    ''' series_colorValue and series_color_htmlValue are independent fields; setting one leaves the
    ''' other unchanged.
    ''' </summary>
    Public Property series_colorValue() As String
        Get
            Return series_color
        End Get
        Set(ByVal value As String)
            series_color = value
        End Set
    End Property
    Private series_color As String


    ''' <summary>
    ''' Stored as raw SQL text that this class neither checks nor parameterises.
    ''' number_of_sql_parametersValue is a separate count that is not kept in step with this string.
    ''' </summary>
    Public Property series_sql_queryValue() As String
        Get
            Return series_sql_query
        End Get
        Set(ByVal value As String)
            series_sql_query = value
        End Set
    End Property
    Private series_sql_query As String


    ''' <summary>
    ''' Plain integers with no range check; any ordering among series is left to the code that sorts
    ''' by them.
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
    ''' The on/off settings here are Integers rather than Booleans, so a value such as 2 or -1 is
    ''' stored exactly as given.
    ''' </summary>
    Public Property highlight_onValue() As Integer
        Get
            Return highlight_on
        End Get
        Set(ByVal value As Integer)
            highlight_on = value
        End Set
    End Property
    Private highlight_on As Integer


    Public Property highlight_styleValue() As Integer
        Get
            Return highlight_style
        End Get
        Set(ByVal value As Integer)
            highlight_style = value
        End Set
    End Property
    Private highlight_style As Integer


    Public Property line_widthValue() As Integer
        Get
            Return line_width
        End Get
        Set(ByVal value As Integer)
            line_width = value
        End Set
    End Property
    Private line_width As Integer

    Public Property series_onValue() As Integer
        Get
            Return series_on
        End Get
        Set(ByVal value As Integer)
            series_on = value
        End Set
    End Property
    Private series_on As Integer


    Public Property line_strokeValue() As String
        Get
            Return line_stroke
        End Get
        Set(ByVal value As String)
            line_stroke = value
        End Set
    End Property
    Private line_stroke As String

    ''' <summary>
    ''' Highlight size is a separate Integer from highlight_onValue and highlight_styleValue;
    ''' setting a size does not switch highlighting on.
    ''' </summary>
    Public Property highlight_sizeValue() As Integer
        Get
            Return highlight_size
        End Get
        Set(ByVal value As Integer)
            highlight_size = value
        End Set
    End Property
    Private highlight_size As Integer

    Public Property ol_client_idValue() As Integer
        Get
            Return ol_client_id
        End Get
        Set(ByVal value As Integer)
            ol_client_id = value
        End Set
    End Property
    Private ol_client_id As Integer


    Public Property number_of_sql_parametersValue() As Integer
        Get
            Return number_of_sql_parameters
        End Get
        Set(ByVal value As Integer)
            number_of_sql_parameters = value
        End Set
    End Property
    Private number_of_sql_parameters As Integer


    ''' <summary>
    ''' The three flag_ properties are separate integers, and nothing here stops more than one of
    ''' them being set at once.
    ''' </summary>
    Public Property flag_costValue() As Integer
        Get
            Return flag_cost
        End Get
        Set(ByVal value As Integer)
            flag_cost = value
        End Set
    End Property
    Private flag_cost As Integer

    Public Property flag_profitValue() As Integer
        Get
            Return flag_profit
        End Get
        Set(ByVal value As Integer)
            flag_profit = value
        End Set
    End Property
    Private flag_profit As Integer

    Public Property flag_grossValue() As Integer
        Get
            Return flag_gross
        End Get
        Set(ByVal value As Integer)
            flag_gross = value
        End Set
    End Property
    Private flag_gross As Integer


    Public Property series_color_htmlValue() As String
        Get
            Return series_color_html
        End Get
        Set(ByVal value As String)
            series_color_html = value
        End Set
    End Property
    Private series_color_html As String

    ''' <summary>
    ''' Kept as a string with no format imposed by this class.
    ''' </summary>
    Public Property series_cacheValue() As String
        Get
            Return series_cache
        End Get
        Set(ByVal value As String)
            series_cache = value
        End Set
    End Property
    Private series_cache As String

End Class
