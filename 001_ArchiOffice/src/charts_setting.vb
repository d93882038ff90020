' Holds the settings for one chart: names and titles, axis labels, grids, fonts and colours, value
' labels, scrolling and zoom, the legend, bar and pie styling, SQL text for the X axis, parameters
' and project filtering, time-period options, and flags such as flag_private and flag_system. Each
' public property reads and writes a private field declared just after it, with no validation,
' defaulting or cross-check between related settings. On/off choices are Integers rather than
' Booleans, colours and fonts are free text, and a few sizes and ratios are Single. Fields start
' at language defaults, Nothing for strings and zero for numbers.
Option Strict Off


Public Class Charts_setting

    ''' <summary>
    ''' chart_nameValue, chart_descriptionValue, chart_titleValue and clc_display_chart_nameValue
    ''' are four separate strings; changing one never updates another.
    ''' </summary>
    Public Property chart_nameValue() As String
        Get
            Return chart_name
        End Get
        Set(ByVal value As String)
            chart_name = value
        End Set
    End Property
    Private chart_name As String

        Public Property chart_descriptionValue() As String
        Get
            Return chart_description
        End Get
        Set(ByVal value As String)
            chart_description = value
        End Set
    End Property
    Private chart_description As String

    ''' <summary>
    ''' The chart kind is free text with no list of allowed values enforced here, so code that
    ''' branches on it must handle unexpected strings, including Nothing on a fresh instance.
    ''' </summary>
    Public Property chart_typeValue() As String
        Get
            Return chart_type
        End Get
        Set(ByVal value As String)
            chart_type = value
        End Set
    End Property
    Private chart_type As String

    ''' <summary>
    ''' Axis label text is kept apart from its switch (chart_x_label_onValue) and its font
    ''' (chart_x_labelfontValue), so each has to be set on its own.
    ''' </summary>
    Public Property chart_x_labelValue() As String
        Get
            Return chart_x_label
        End Get
        Set(ByVal value As String)
            chart_x_label = value
        End Set
    End Property
    Private chart_x_label As String

    Public Property chart_y_labelValue() As String
        Get
            Return chart_y_label
        End Get
        Set(ByVal value As String)
            chart_y_label = value
        End Set
    End Property
    Private chart_y_label As String

    ''' <summary>
    ''' Grid switches are Integers, and any number is stored unchanged. The grid colours live
    ''' further down, in chart_x_grid_colorValue and chart_y_grid_colorValue.
    ''' </summary>
    Public Property chart_x_grid_onValue() As Integer
        Get
            Return chart_x_grid_on
        End Get
        Set(ByVal value As Integer)
            chart_x_grid_on = value
        End Set
    End Property
    Private chart_x_grid_on As Integer

    Public Property chart_y_grid_onValue() As Integer
        Get
            Return chart_y_grid_on
        End Get
        Set(ByVal value As Integer)
            chart_y_grid_on = value
        End Set
    End Property
    Private chart_y_grid_on As Integer

    ''' <summary>
    ''' A Single, so a fractional factor such as 1.5 can be stored. A fresh instance holds 0 until a
    ''' caller sets it.
    ''' </summary>
    Public Property chart_y_range_multiplierValue() As Single
        Get
            Return chart_y_range_multiplier
        End Get
        Set(ByVal value As Single)
            chart_y_range_multiplier = value
        End Set
    End Property
    Private chart_y_range_multiplier As Single

    Public Property chart_x_label_onValue() As Integer
        Get
            Return chart_x_label_on
        End Get
        Set(ByVal value As Integer)
            chart_x_label_on = value
        End Set
    End Property
    Private chart_x_label_on As Integer

    ''' <summary>
    ''' No underscore before font in this name. It is backed by chart_x_labelfont, while a different
    ''' field, chart_x_label_font, sits behind chart_values_label_styleValue.
    ''' </summary>
    Public Property chart_x_labelfontValue() As String
        Get
            Return chart_x_labelfont
        End Get
        Set(ByVal value As String)
            chart_x_labelfont = value
        End Set
    End Property
    Private chart_x_labelfont As String

    Public Property chart_y_label_onValue() As Integer
        Get
            Return chart_y_label_on
        End Get
        Set(ByVal value As Integer)
            chart_y_label_on = value
        End Set
    End Property
    Private chart_y_label_on As Integer

    ''' <summary>
    ''' chart_values_onValue, chart_values_colorValue, chart_values_fontValue and
    ''' chart_values_label_angleValue share the value-label prefix but are spread through the class
    ''' and set separately.
    ''' </summary>
    Public Property chart_values_onValue() As Integer
        Get
            Return chart_values_on
        End Get
        Set(ByVal value As Integer)
            chart_values_on = value
        End Set
    End Property
    Private chart_values_on As Integer

    ''' <summary>
    ''' Declared as Integer, unlike the String chart_y_prefixValue. Under Option Strict Off,
    ''' assigning text such as "5" converts it to 5, while non-numeric text throws an
    ''' InvalidCastException at the assignment.
    ''' </summary>
    Public Property chart_values_prefixValue() As Integer
        Get
            Return chart_values_prefix
        End Get
        Set(ByVal value As Integer)
            chart_values_prefix = value
        End Set
    End Property
    Private chart_values_prefix As Integer

    Public Property chart_values_postfixValue() As Integer
        Get
            Return chart_values_postfix
        End Get
        Set(ByVal value As Integer)
            chart_values_postfix = value
        End Set
    End Property
    Private chart_values_postfix As Integer

    ''' <summary>
    ''' Strings, so any text can go before or after Y values; empty and Nothing are both stored as
    ''' given.
    ''' </summary>
    Public Property chart_y_prefixValue() As String
        Get
            Return chart_y_prefix
        End Get
        Set(ByVal value As String)
            chart_y_prefix = value
        End Set
    End Property
    Private chart_y_prefix As String

    Public Property chart_y_postfixValue() As String
        Get
            Return chart_y_postfix
        End Get
        Set(ByVal value As String)
            chart_y_postfix = value
        End Set
    End Property
    Private chart_y_postfix As String

    ''' <summary>
    ''' Angles are plain Integers with no range limit, and whatever number is set comes back
    ''' unchanged.
    ''' </summary>
    Public Property chart_x_label_angleValue() As Integer
        Get
            Return chart_x_label_angle
        End Get
        Set(ByVal value As Integer)
            chart_x_label_angle = value
        End Set
    End Property
    Private chart_x_label_angle As Integer

    Public Property chart_y_label_angleValue() As Integer
        Get
            Return chart_y_label_angle
        End Get
        Set(ByVal value As Integer)
            chart_y_label_angle = value
        End Set
    End Property
    Private chart_y_label_angle As Integer

    ''' <summary>
    ''' Scroller switches are Integers. The Y scroller's position is a separate String,
    ''' chart_y_scroller_positionValue.
    ''' </summary>
    Public Property chart_x_scroller_onValue() As Integer
        Get
            Return chart_x_scroller_on
        End Get
        Set(ByVal value As Integer)
            chart_x_scroller_on = value
        End Set
    End Property
    Private chart_x_scroller_on As Integer

    Public Property chart_y_scroller_onValue() As Integer
        Get
            Return chart_y_scroller_on
        End Get
        Set(ByVal value As Integer)
            chart_y_scroller_on = value
        End Set
    End Property
    Private chart_y_scroller_on As Integer

    Public Property chart_titleValue() As String
        Get
            Return chart_title
        End Get
        Set(ByVal value As String)
            chart_title = value
        End Set
    End Property
    Private chart_title As String

    ''' <summary>
    ''' Title text, switch and font are three separate properties, so turning the switch on does not
    ''' supply a title or a font.
    ''' </summary>
    Public Property chart_title_onValue() As Integer
        Get
            Return chart_title_on
        End Get
        Set(ByVal value As Integer)
            chart_title_on = value
        End Set
    End Property
    Private chart_title_on As Integer

    ''' <summary>
    ''' The 3D switch is independent of chart_3d_depthValue, which holds 0 until set.
    ''' </summary>
    Public Property chart_3D_onValue() As Integer
        Get
            Return chart_3D_on
        End Get
        Set(ByVal value As Integer)
            chart_3D_on = value
        End Set
    End Property
    Private chart_3D_on As Integer

    ''' <summary>
    ''' Stacked and zoom switches are Integers like the other on/off settings and start at 0.
    ''' </summary>
    Public Property chart_stacked_onValue() As Integer
        Get
            Return chart_stacked_on
        End Get
        Set(ByVal value As Integer)
            chart_stacked_on = value
        End Set
    End Property
    Private chart_stacked_on As Integer

    Public Property chart_zoom_onValue() As Integer
        Get
            Return chart_zoom_on
        End Get
        Set(ByVal value As Integer)
            chart_zoom_on = value
        End Set
    End Property
    Private chart_zoom_on As Integer

    ''' <summary>
    ''' An Integer here, as on Chart_Series, Chart_Series_Param and Chart_Series_Param_items;
    ''' nothing in these classes checks that the values match.
    ''' </summary>
    Public Property ol_client_idValue() As Integer
        Get
            Return ol_client_id
        End Get
        Set(ByVal value As Integer)
            ol_client_id = value
        End Set
    End Property
    Private ol_client_id As Integer

    ''' <summary>
    ''' Colours are kept as text with no parsing, so any string is accepted here and can fail only
    ''' where some other code converts it.
    ''' </summary>
    Public Property chart_background_colorValue() As String
        Get
            Return chart_background_color
        End Get
        Set(ByVal value As String)
            chart_background_color = value
        End Set
    End Property
    Private chart_background_color As String

    Public Property chart_x_label_styleValue() As String
        Get
            Return chart_x_label_style
        End Get
        Set(ByVal value As String)
            chart_x_label_style = value
        End Set
    End Property
    Private chart_x_label_style As String

    ''' <summary>
    ''' A Single, so a fractional step such as 0.5 fits. chart_y_decimalsValue is a separate Integer
    ''' and is not derived from the interval.
    ''' </summary>
    Public Property chart_y_intervalsValue() As Single
        Get
            Return chart_y_intervals
        End Get
        Set(ByVal value As Single)
            chart_y_intervals = value
        End Set
    End Property
    Private chart_y_intervals As Single

    Public Property chart_y_decimalsValue() As Integer
        Get
            Return chart_y_decimals
        End Get
        Set(ByVal value As Integer)
            chart_y_decimals = value
        End Set
    End Property
    Private chart_y_decimals As Integer

    ''' <summary>
    ''' Scroller and range positions are held as strings, not numbers or enums, so any spelling is
    ''' accepted.
    ''' </summary>
    Public Property chart_y_scroller_positionValue() As String
        Get
            Return chart_y_scroller_position
        End Get
        Set(ByVal value As String)
            chart_y_scroller_position = value
        End Set
    End Property
    Private chart_y_scroller_position As String

    Public Property chart_values_colorValue() As String
        Get
            Return chart_values_color
        End Get
        Set(ByVal value As String)
            chart_values_color = value
        End Set
    End Property
    Private chart_values_color As String

    Public Property chart_foreground_colorValue() As String
        Get
            Return chart_foreground_color
        End Get
        Set(ByVal value As String)
            chart_foreground_color = value
        End Set
    End Property
    Private chart_foreground_color As String

    Public Property chart_title_fontValue() As String
        Get
            Return chart_title_font
        End Get
        Set(ByVal value As String)
            chart_title_font = value
        End Set
    End Property
    Private chart_title_font As String

    ''' <summary>
    ''' Backed by the field chart_x_label_font, which no other member uses and which is distinct
    ''' from chart_x_labelfont behind chart_x_labelfontValue.
    ''' </summary>
    Public Property chart_values_label_styleValue() As String
        Get
            Return chart_x_label_font
        End Get
        Set(ByVal value As String)
            chart_x_label_font = value
        End Set
    End Property
    Private chart_x_label_font As String

    Public Property chart_y_label_fontValue() As String
        Get
            Return chart_y_label_font
        End Get
        Set(ByVal value As String)
            chart_y_label_font = value
        End Set
    End Property
    Private chart_y_label_font As String

    Public Property chart_x_grid_colorValue() As String
        Get
            Return chart_x_grid_color
        End Get
        Set(ByVal value As String)
            chart_x_grid_color = value
        End Set
    End Property
    Private chart_x_grid_color As String

    ''' <summary>
    ''' The three sample-label settings are independent of flag_use_samples_x_labelsValue further
    ''' down; setting one side leaves the other unchanged.
    ''' </summary>
    Public Property chart_x_sample_label_colorValue() As String
        Get
            Return chart_x_sample_label_color
        End Get
        Set(ByVal value As String)
            chart_x_sample_label_color = value
        End Set
    End Property
    Private chart_x_sample_label_color As String

    Public Property chart_x_sample_label_fontValue() As String
        Get
            Return chart_x_sample_label_font
        End Get
        Set(ByVal value As String)
            chart_x_sample_label_font = value
        End Set
    End Property
    Private chart_x_sample_label_font As String

    Public Property chart_x_sample_label_angleValue() As Integer
        Get
            Return chart_x_sample_label_angle
        End Get
        Set(ByVal value As Integer)
            chart_x_sample_label_angle = value
        End Set
    End Property
    Private chart_x_sample_label_angle As Integer

    Public Property chart_y_grid_colorValue() As String
        Get
            Return chart_y_grid_color
        End Get
        Set(ByVal value As String)
            chart_y_grid_color = value
        End Set
    End Property
    Private chart_y_grid_color As String

    ''' <summary>
    ''' The value-label angle is an Integer, like the X and Y label angles, rather than a Single
    ''' like the sizes.
    ''' </summary>
    Public Property chart_values_label_angleValue() As Integer
        Get
            Return chart_values_label_angle
        End Get
        Set(ByVal value As Integer)
            chart_values_label_angle = value
        End Set
    End Property
    Private chart_values_label_angle As Integer

    Public Property chart_y_range_positionValue() As String
        Get
            Return chart_y_range_position
        End Get
        Set(ByVal value As String)
            chart_y_range_position = value
        End Set
    End Property
    Private chart_y_range_position As String

    Public Property chart_y_label_colorValue() As String
        Get
            Return chart_y_label_color
        End Get
        Set(ByVal value As String)
            chart_y_label_color = value
        End Set
    End Property
    Private chart_y_label_color As String

    Public Property chart_values_fontValue() As String
        Get
            Return chart_values_font
        End Get
        Set(ByVal value As String)
            chart_values_font = value
        End Set
    End Property
    Private chart_values_font As String

    Public Property chart_y_grid_adjustment_onValue() As Integer
        Get
            Return chart_y_grid_adjustment_on
        End Get
        Set(ByVal value As Integer)
            chart_y_grid_adjustment_on = value
        End Set
    End Property
    Private chart_y_grid_adjustment_on As Integer

    ''' <summary>
    ''' SQL text for the X axis is stored raw, and this class does not run, check or parameterise
    ''' it. The same holds for clc_param_sqlValue and project_filter_sqlValue.
    ''' </summary>
    Public Property chart_x_sql_queryValue() As String
        Get
            Return chart_x_sql_query
        End Get
        Set(ByVal value As String)
            chart_x_sql_query = value
        End Set
    End Property
    Private chart_x_sql_query As String

    Public Property chart_categoryValue() As String
        Get
            Return chart_category
        End Get
        Set(ByVal value As String)
            chart_category = value
        End Set
    End Property
    Private chart_category As String

    ''' <summary>
    ''' flag_systemValue, flag_privateValue, flag_for_usersValue and flag_for_projectsValue are
    ''' unrelated Integers here, and no combination of them is rejected.
    ''' </summary>
    Public Property flag_systemValue() As Integer
        Get
            Return flag_system
        End Get
        Set(ByVal value As Integer)
            flag_system = value
        End Set
    End Property
    Private flag_system As Integer

    ''' <summary>
    ''' param_argValue and clc_param_sqlValue are plain strings with no parsing and no link to
    ''' Chart_Series_Param objects.
    ''' </summary>
    Public Property param_argValue() As String
        Get
            Return param_arg
        End Get
        Set(ByVal value As String)
            param_arg = value
        End Set
    End Property
    Private param_arg As String

    Public Property clc_param_sqlValue() As String
        Get
            Return clc_param_sql
        End Get
        Set(ByVal value As String)
            clc_param_sql = value
        End Set
    End Property
    Private clc_param_sql As String

    ''' <summary>
    ''' An Integer switch with no tie to chartRTFilters.hasFilters, which is a Boolean on a
    ''' different object.
    ''' </summary>
    Public Property flag_display_filtersValue() As Integer
        Get
            Return flag_display_filters
        End Get
        Set(ByVal value As Integer)
            flag_display_filters = value
        End Set
    End Property
    Private flag_display_filters As Integer

    ''' <summary>
    ''' The legend switch, column count and position are Integers and the font is a String.
    ''' legend_positionValue is a bare number with no mapping to a Docking value defined here.
    ''' </summary>
    Public Property legend_onValue() As Integer
        Get
            Return legend_on
        End Get
        Set(ByVal value As Integer)
            legend_on = value
        End Set
    End Property
    Private legend_on As Integer

    Public Property legend_fontValue() As String
        Get
            Return legend_font
        End Get
        Set(ByVal value As String)
            legend_font = value
        End Set
    End Property
    Private legend_font As String

    Public Property legend_columnsValue() As Integer
        Get
            Return legend_columns
        End Get
        Set(ByVal value As Integer)
            legend_columns = value
        End Set
    End Property
    Private legend_columns As Integer

    Public Property legend_positionValue() As Integer
        Get
            Return legend_position
        End Get
        Set(ByVal value As Integer)
            legend_position = value
        End Set
    End Property
    Private legend_position As Integer

    ''' <summary>
    ''' The Y limits are two independent Integers that both start at 0, and nothing ensures the
    ''' minimum is below the maximum.
    ''' </summary>
    Public Property chart_y_limit_maxValue() As Integer
        Get
            Return chart_y_limit_max
        End Get
        Set(ByVal value As Integer)
            chart_y_limit_max = value
        End Set
    End Property
    Private chart_y_limit_max As Integer

    Public Property chart_y_limit_minValue() As Integer
        Get
            Return chart_y_limit_min
        End Get
        Set(ByVal value As Integer)
            chart_y_limit_min = value
        End Set
    End Property
    Private chart_y_limit_min As Integer

    ''' <summary>
    ''' Bar type, alignment, outline switch and shape are Integers, the outline colour is text and
    ''' the width is a Single, so a fractional width such as 0.8 can be held.
    ''' </summary>
    Public Property bar_typeValue() As Integer
        Get
            Return bar_type
        End Get
        Set(ByVal value As Integer)
            ' Value is the same parameter as value in the signature because Visual Basic names
            ' ignore case, so the mixed spelling in this class's setters has no effect.
            bar_type = Value
        End Set
    End Property
    Private bar_type As Integer

    Public Property bar_outline_colorValue() As String
        Get
            Return bar_outline_color
        End Get
        Set(ByVal value As String)
            bar_outline_color = value
        End Set
    End Property
    Private bar_outline_color As String

    Public Property bar_widthValue() As Single
        Get
            Return bar_width
        End Get
        Set(ByVal value As Single)
            bar_width = Value
        End Set
    End Property
    Private bar_width As Single

    Public Property bar_alignmentValue() As Integer
        Get
            Return bar_alignment
        End Get
        Set(ByVal value As Integer)
            bar_alignment = Value
        End Set
    End Property
    Private bar_alignment As Integer

    Public Property bar_outline_onValue() As Integer
        Get
            Return bar_outline_on
        End Get
        Set(ByVal value As Integer)
            bar_outline_on = Value
        End Set
    End Property
    Private bar_outline_on As Integer

    Public Property bar_shapeValue() As Integer
        Get
            Return bar_shape
        End Get
        Set(ByVal value As Integer)
            bar_shape = Value
        End Set
    End Property
    Private bar_shape As Integer

    ''' <summary>
    ''' Pie series style and percent-label style are free text, while the percent switch and the
    ''' decimal count are Integers.
    ''' </summary>
    Public Property pie_series_styleValue() As String
        Get
            Return pie_series_style
        End Get
        Set(ByVal value As String)
            pie_series_style = value
        End Set
    End Property
    Private pie_series_style As String

    Public Property pie_percent_labels_onValue() As Integer
        Get
            Return pie_percent_labels_on
        End Get
        Set(ByVal value As Integer)
            pie_percent_labels_on = value
        End Set
    End Property
    Private pie_percent_labels_on As Integer

    ''' <summary>
    ''' Separate from chart_y_decimalsValue; a value of 2 in one has no effect on the other.
    ''' </summary>
    Public Property pie_percent_decimalsValue() As Integer
        Get
            Return pie_percent_decimals
        End Get
        Set(ByVal value As Integer)
            pie_percent_decimals = value
        End Set
    End Property
    Private pie_percent_decimals As Integer

    Public Property pie_percent_label_styleValue() As String
        Get
            Return pie_percent_label_style
        End Get
        Set(ByVal value As String)
            pie_percent_label_style = value
        End Set
    End Property
    Private pie_percent_label_style As String

    Public Property pie_label_onValue() As Integer
        Get
            Return pie_label_on
        End Get
        Set(ByVal value As Integer)
            pie_label_on = value
        End Set
    End Property
    Private pie_label_on As Integer

    Public Property pie_label_fontValue() As String
        Get
            Return pie_label_font
        End Get
        Set(ByVal value As String)
            pie_label_font = value
        End Set
    End Property
    Private pie_label_font As String

    Public Property pie_angleValue() As Integer
        Get
            Return pie_angle
        End Get
        Set(ByVal value As Integer)
            pie_angle = value
        End Set
    End Property
    Private pie_angle As Integer

    ''' <summary>
    ''' Depth and detached distance are Singles so fractional amounts fit, whereas pie_angleValue is
    ''' an Integer.
    ''' </summary>
    Public Property pie_depthValue() As Single
        Get
            Return pie_depth
        End Get
        Set(ByVal value As Single)
            pie_depth = value
        End Set
    End Property
    Private pie_depth As Single

    Public Property pie_detached_distanceValue() As Single
        Get
            Return pie_detached_distance
        End Get
        Set(ByVal value As Single)
            pie_detached_distance = value
        End Set
    End Property
    Private pie_detached_distance As Single

    ''' <summary>
    ''' The separator colour and its switch are independent, so setting a colour does not change
    ''' pie_slice_separator_onValue.
    ''' </summary>
    Public Property pie_slice_separator_colorValue() As String
        Get
            Return pie_slice_separator_color
        End Get
        Set(ByVal value As String)
            pie_slice_separator_color = Value
        End Set
    End Property
    Private pie_slice_separator_color As String

    Public Property pie_slice_separator_onValue() As Integer
        Get
            Return pie_slice_separator_on
        End Get
        Set(ByVal value As Integer)
            pie_slice_separator_on = value
        End Set
    End Property
    Private pie_slice_separator_on As Integer

    Public Property pie_rotator_onValue() As Integer
        Get
            Return pie_rotator_on
        End Get
        Set(ByVal value As Integer)
            pie_rotator_on = Value
        End Set
    End Property
    Private pie_rotator_on As Integer

    ''' <summary>
    ''' A single Integer, not a list of slices, with no range check.
    ''' </summary>
    Public Property pie_detached_slicesValue() As Integer
        Get
            Return pie_detached_slices
        End Get
        Set(ByVal value As Integer)
            pie_detached_slices = value
        End Set
    End Property
    Private pie_detached_slices As Integer


    Public Property flag_privateValue() As Integer
        Get
            Return flag_private
        End Get
        Set(ByVal value As Integer)
            flag_private = value
        End Set
    End Property
    Private flag_private As Integer

    ''' <summary>
    ''' An Integer depth, whereas pie_depthValue is a Single.
    ''' </summary>
    Public Property chart_3d_depthValue() As Integer
        Get
            Return chart_3d_depth
        End Get
        Set(ByVal value As Integer)
            chart_3d_depth = value
        End Set
    End Property
    Private chart_3d_depth As Integer

    Public Property pie_label_colorValue() As String
        Get
            Return pie_label_color
        End Get
        Set(ByVal Value As String)
            pie_label_color = value
        End Set
    End Property
    Private pie_label_color As String

    Public Property flag_use_static_x_labelsValue() As Integer
        Get
            Return flag_use_static_x_labels
        End Get
        Set(ByVal Value As Integer)
            flag_use_static_x_labels = value
        End Set
    End Property
    Private flag_use_static_x_labels As Integer

    ''' <summary>
    ''' The static labels are held as one string, not a list. flag_use_static_x_labelsValue is
    ''' stored separately and does not require this string to be filled.
    ''' </summary>
    Public Property static_x_labelsValue() As String
        Get
            Return static_x_labels
        End Get
        Set(ByVal Value As String)
            static_x_labels = value
        End Set
    End Property
    Private static_x_labels As String

    ''' <summary>
    ''' Combine and multicolour switches are Integers like the other flags and accept any number.
    ''' </summary>
    Public Property flag_combine_seriesValue() As Integer
        Get
            Return flag_combine_series
        End Get
        Set(ByVal Value As Integer)
            flag_combine_series = value
        End Set
    End Property
    Private flag_combine_series As Integer

    Public Property flag_use_samples_x_labelsValue() As Integer
        Get
            Return flag_use_samples_x_labels
        End Get
        Set(ByVal Value As Integer)
            flag_use_samples_x_labels = value
        End Set
    End Property
    Private flag_use_samples_x_labels As Integer

    Public Property flag_use_multicolorValue() As Integer
        Get
            Return flag_use_multicolor
        End Get
        Set(ByVal Value As Integer)
            flag_use_multicolor = value
        End Set
    End Property
    Private flag_use_multicolor As Integer

    ''' <summary>
    ''' Stored apart from user_project_filterValue and project_filter_sqlValue below; none of the
    ''' three is checked against the others.
    ''' </summary>
    Public Property flag_requires_projectValue() As Integer
        Get
            Return flag_requires_project
        End Get
        Set(ByVal Value As Integer)
            flag_requires_project = value
        End Set
    End Property
    Private flag_requires_project As Integer

    Public Property clc_display_chart_nameValue() As String
        Get
            Return clc_display_chart_name
        End Get
        Set(ByVal Value As String)
            clc_display_chart_name = value
        End Set
    End Property
    Private clc_display_chart_name As String

    Public Property flag_profitability_chartValue() As Integer
        Get
            Return flag_profitability_chart
        End Get
        Set(ByVal Value As Integer)
            flag_profitability_chart = value
        End Set
    End Property
    Private flag_profitability_chart As Integer

    Public Property flag_for_usersValue() As Integer
        Get
            Return flag_for_users
        End Get
        Set(ByVal Value As Integer)
            flag_for_users = value
        End Set
    End Property
    Private flag_for_users As Integer

    Public Property flag_for_projectsValue() As Integer
        Get
            Return flag_for_projects
        End Get
        Set(ByVal Value As Integer)
            flag_for_projects = Value
        End Set
    End Property
    Private flag_for_projects As Integer

    ''' <summary>
    ''' flag_use_time_periodValue, time_periodValue, time_period_fieldValue,
    ''' flag_allow_time_period_filterValue and flag_exclude_current_monthValue are stored
    ''' separately. The period itself is an Integer and the field name is text.
    ''' </summary>
    Public Property flag_use_time_periodValue() As Integer
        Get
            Return flag_use_time_period
        End Get
        Set(ByVal Value As Integer)
            flag_use_time_period = Value
        End Set
    End Property
    Private flag_use_time_period As Integer

    Public Property time_periodValue() As Integer
        Get
            Return time_period
        End Get
        Set(ByVal Value As Integer)
            time_period = Value
        End Set
    End Property

    Private time_period As Integer

    ''' <summary>
    ''' An Integer here, while chartRTFilters keeps its current-month exclusion as a Boolean. Code
    ''' copying one to the other converts under Option Strict Off: 0 becomes False and any other
    ''' number True, and True converts back to -1, not 1.
    ''' </summary>
    Public Property flag_exclude_current_monthValue() As Integer
        Get
            Return flag_exclude_current_month
        End Get
        Set(ByVal Value As Integer)
            flag_exclude_current_month = Value
        End Set
    End Property
    Private flag_exclude_current_month As Integer

    Public Property time_period_fieldValue() As String
        Get
            Return time_period_field
        End Get
        Set(ByVal Value As String)
            time_period_field = Value
        End Set
    End Property
    Private time_period_field As String

    Public Property flag_allow_time_period_filterValue() As Integer
        Get
            Return flag_allow_time_period_filter
        End Get
        Set(ByVal Value As Integer)
            flag_allow_time_period_filter = Value
        End Set
    End Property
    Private flag_allow_time_period_filter As Integer

    ''' <summary>
    ''' user_project_filterValue is an Integer and project_filter_sqlValue is raw SQL text; neither
    ''' is validated or derived from the other.
    ''' </summary>
    Public Property user_project_filterValue() As Integer
        Get
            Return user_project_filter
        End Get
        Set(ByVal Value As Integer)
            user_project_filter = Value
        End Set
    End Property
    Private user_project_filter As Integer

    Public Property project_filter_sqlValue() As String
        Get
            Return project_filter_sql
        End Get
        Set(ByVal Value As String)
            project_filter_sql = Value
        End Set
    End Property
    Private project_filter_sql As String

    ''' <summary>
    ''' A cache setting kept as a string, like series_cacheValue on Chart_Series; this class gives
    ''' it no format or meaning.
    ''' </summary>
    Public Property chart_cacheValue() As String
        Get
            Return chart_cache
        End Get
        Set(ByVal Value As String)
            chart_cache = Value
        End Set
    End Property
    Private chart_cache As String

End Class
