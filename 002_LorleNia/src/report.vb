' Holds the settings and state for producing one report: a DataView of rows to show, a report file
' path, grouping choices, display flags and a Crystal Reports ReportDocument. It also declares
' ADO.NET fields for a dataset, an adapter and a command builder, and private fields that mirror
' the columns of a report record. Each public property simply reads or writes its backing field
' with no checks. A value is stored exactly as given, including Nothing or an empty string, so
' callers must set what the report needs before it is used.
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Data.SqlClient

Partial Public Class report

#Region " Variables or Objects or Properties "

    ''' <summary>
    ''' Despite the ds prefix, this is a DataView, not a DataSet, so any RowFilter or Sort set on it
    ''' shapes the rows that readers see.
    ''' </summary>
    Private _dsViewReport As DataView
    Private _ReportPath As String
    Private _Type As Boolean
    Private _Totals As String
    Private _ShowHideAdditional As Boolean
    Private _EmployeeORRoleGroup As String
    Private _ServiceTypeGroup As String
    Private _ProjectNameORNumberGroup As String
    Private _PhaseGroup As String
    Private _JobCodeGroup As String
    Private _ExpenseTypeGroup As String
    Private _PageBreak As Boolean
    ''' <summary>
    ''' This auto-implemented property has no declared backing field and stays Nothing until a
    ''' caller assigns it.
    ''' </summary>
    Public Property sViewOption As String

    Public Property dsViewReport() As DataView
        Get
            Return _dsViewReport
        End Get
        Set(ByVal value As DataView)
            _dsViewReport = value
        End Set
    End Property

    ''' <summary>
    ''' [Boolean] in brackets is the ordinary System.Boolean type, and the value is stored in _Type
    ''' unchanged.
    ''' </summary>
    Public Property Type() As [Boolean]
        Get
            Return _Type
        End Get
        Set(ByVal value As [Boolean])
            _Type = value
        End Set
    End Property

    Public Property PageBreak() As [Boolean]
        Get
            Return _PageBreak
        End Get
        Set(ByVal value As [Boolean])
            _PageBreak = value
        End Set
    End Property

    Public Property Totals() As [String]
        Get
            Return _Totals
        End Get
        Set(ByVal value As [String])
            _Totals = value
        End Set
    End Property

    Public Property ReportPath() As String
        Get
            Return _ReportPath
        End Get
        Set(ByVal value As String)
            _ReportPath = value
        End Set
    End Property

    Public Property ShowHideAdditional() As Boolean
        Get
            Return _ShowHideAdditional
        End Get
        Set(ByVal value As Boolean)
            _ShowHideAdditional = value
        End Set
    End Property

    ''' <summary>
    ''' This is auto-implemented like sViewOption, so the Crystal ReportDocument is Nothing until a
    ''' caller assigns one.
    ''' </summary>
    Public Property RptDoc_view_report As ReportDocument

    ''' <summary>
    ''' This and the following group properties store free-form strings, so any value, including
    ''' Nothing, is accepted and passed on as given.
    ''' </summary>
    Public Property EmployeeORRoleGroup() As String
        Get
            Return _EmployeeORRoleGroup
        End Get
        Set(ByVal value As String)
            _EmployeeORRoleGroup = value
        End Set
    End Property

    Public Property ServiceTypeGroup() As String
        Get
            Return _ServiceTypeGroup
        End Get
        Set(ByVal value As String)
            _ServiceTypeGroup = value
        End Set
    End Property

    Public Property ProjectNameORNumberGroup() As String
        Get
            Return _ProjectNameORNumberGroup
        End Get
        Set(ByVal value As String)
            _ProjectNameORNumberGroup = value
        End Set
    End Property

    Public Property PhaseGroup() As String
        Get
            Return _PhaseGroup
        End Get
        Set(ByVal value As String)
            _PhaseGroup = value
        End Set
    End Property

    Public Property JobCodeGroup() As String
        Get
            Return _JobCodeGroup
        End Get
        Set(ByVal value As String)
            _JobCodeGroup = value
        End Set
    End Property

    Public Property ExpenseTypeGroup() As String
        Get
            Return _ExpenseTypeGroup
        End Get
        Set(ByVal value As String)
            _ExpenseTypeGroup = value
        End Set
    End Property

#End Region

#Region " DataSet "

    ''' <summary>
    ''' SqlCommandBuilder can generate insert, update and delete commands only from an adapter whose
    ''' select command reads one table that has a primary key or unique column.
    ''' </summary>
    Private _ds_report As DataSet
    Private _da_report As SqlDataAdapter
    Private _cmdBuilder As SqlCommandBuilder

#End Region

#Region " Record Properties "

    ''' <summary>
    ''' Nullable(Of Integer) fields can hold Nothing for a missing value, while the Guid fields are
    ''' value types that cannot be Nothing and start at their default value.
    ''' </summary>
    Private _ol_client_id As Nullable(Of Integer)
    Private _report_id As Guid
    Private _name As String
    Private _description As String
    Private _sort_order As Nullable(Of Integer)
    Private _code As String
    Private _user_id As Guid
    Private _report_type As String
    Private _flag_default As Nullable(Of Integer)
    ''' <summary>
    ''' The query text is stored as four separate strings for select, from, where and order, and
    ''' each one can be changed on its own.
    ''' </summary>
    Private _query_select As String
    Private _query_from As String
    Private _query_where As String
    Private _query_order As String
    Private _parent_id As Guid
    Private _query_order_display As String
    Private _base_table_name As String
    Private _flag_system As Nullable(Of Integer)
    Private _output_format As String
    Private _preview_image As String
    Private _report_category_id As String
    Private _header_path As String
    Private _footer_path As String
    Private _title As String
    Private _sql_query As String
    Private _tab_id As Guid
    Private _tab_msg As String
    ''' <summary>
    ''' The numbered mreports parameters are held only as strings, so any conversion to numbers or
    ''' dates must be done by whatever code reads them.
    ''' </summary>
    Private _mreports_param01 As String
    Private _mreports_param02 As String
    Private _mreports_param03 As String
    Private _mreports_param04 As String
    Private _mreports_param05 As String
    Private _mreports_param06 As String
    Private _mreports_param07 As String
    Private _mreports_param08 As String
    Private _mreports_param09 As String
    Private _embedded_eval As String
    Private _find_array_nrelements As Nullable(Of Integer)
    Private _find_array_nrrecords As Nullable(Of Integer)
    Private _foundset_size As Nullable(Of Integer)
    Private _foundset_pks As String
    Private _foundset_use As Nullable(Of Integer)
    Private _report_file_join_id As Guid
    Private _flag_public As Nullable(Of Integer)
    Private _find_array As String
    Private _find_array_dataproviders As String
    Private _shuffle As Nullable(Of Integer)
    Private _flag_active As Nullable(Of Integer)
    Private _IsCustom As Nullable(Of Integer)
    ''' <summary>
    ''' Parameters 10 to 12 continue the numbered sequence after the other record fields and are
    ''' also held only as strings.
    ''' </summary>
    Private _mreports_param10 As String
    Private _mreports_param11 As String
    Private _mreports_param12 As String

#End Region

End Class
