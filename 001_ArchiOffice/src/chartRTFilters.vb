' Holds the filter choices for a chart run: a date range kept as strings, on/off options,
' single-value and list selections for principal, department, users and leader, and charge and
' reimbursement categories. Every property only stores and returns its value with no checks, so
' keeping the properties consistent with each other is left to whoever fills the object.
Option Strict Off


Public Class chartRTFilters

    ''' <summary>
    ''' Each enum offers the single categories plus All. A new instance starts at the first member,
    ''' Charge, because an unset enum field is zero.
    ''' </summary>
    Enum ChargeCats
        Charge
        NoCharge
        All
    End Enum

    ''' <summary>
    ''' As with ChargeCats, a fresh instance holds Reimbursable, not All.
    ''' </summary>
    Enum ReimbCats
        Reimbursable
        NonReimbursable
        All
    End Enum

    ''' <summary>
    ''' Not derived from the other properties; it stays False until a caller sets it, whatever
    ''' filters are filled in.
    ''' </summary>
    Dim _hasFilters As Boolean
    Public Property hasFilters() As Boolean
        Get
            Return _hasFilters
        End Get
        Set(ByVal value As Boolean)
            _hasFilters = value
        End Set
    End Property

    Dim _filterRange As String
    Public Property filterRange() As String
        Get
            Return _filterRange
        End Get
        Set(ByVal value As String)
            _filterRange = value
        End Set
    End Property

    ''' <summary>
    ''' Dates are kept as text with no parsing or format check, and both start as Nothing.
    ''' </summary>
    Dim _fromDate As String
    Public Property fromDate() As String
        Get
            Return _fromDate
        End Get
        Set(ByVal value As String)
            _fromDate = value
        End Set
    End Property

    Dim _toDate As String
    Public Property toDate() As String
        Get
            Return _toDate
        End Get
        Set(ByVal value As String)
            _toDate = value
        End Set
    End Property

    Dim _excludeCurrMonth As Boolean
    Public Property excludeCurrMonth() As Boolean
        Get
            Return _excludeCurrMonth
        End Get
        Set(ByVal value As Boolean)
            _excludeCurrMonth = value
        End Set
    End Property

    ''' <summary>
    ''' The four lists start as Nothing, not empty, so code reading them must check before
    ''' enumerating. The setters keep the caller's list object itself, so later changes to that list
    ''' show through here.
    ''' </summary>
    Dim _listPrincipal As List(Of String)
    Public Property listPrincipal() As List(Of String)
        Get
            Return _listPrincipal
        End Get
        Set(ByVal value As List(Of String))
            _listPrincipal = value
        End Set
    End Property

    Dim _listDepartment As List(Of String)
    Public Property listDepartment() As List(Of String)
        Get
            Return _listDepartment
        End Get
        Set(ByVal value As List(Of String))
            _listDepartment = value
        End Set
    End Property

    Dim _listUsers As List(Of String)
    Public Property listUsers() As List(Of String)
        Get
            Return _listUsers
        End Get
        Set(ByVal value As List(Of String))
            _listUsers = value
        End Set
    End Property

    Dim _listLeader As List(Of String)
    Public Property listLeader() As List(Of String)
        Get
            Return _listLeader
        End Get
        Set(ByVal value As List(Of String))
            _listLeader = value
        End Set
    End Property

    Dim _activeProjects As Boolean
    Public Property activeProjects() As Boolean
        Get
            Return _activeProjects
        End Get
        Set(ByVal value As Boolean)
            _activeProjects = value
        End Set
    End Property

    ''' <summary>
    ''' These single-value strings sit beside the lists with no link between them; setting principal
    ''' does not touch listPrincipal, and the same holds for department and leader.
    ''' </summary>
    Dim _principal As String
    Public Property principal() As String
        Get
            Return _principal
        End Get
        Set(ByVal value As String)
            _principal = value
        End Set
    End Property

    Dim _department As String
    Public Property department() As String
        Get
            Return _department
        End Get
        Set(ByVal value As String)
            _department = value
        End Set
    End Property

    Dim _chargeStatus As ChargeCats
    Public Property chargeStatus() As ChargeCats
        Get
            Return _chargeStatus
        End Get
        Set(ByVal value As ChargeCats)
            _chargeStatus = value
        End Set
    End Property

    Dim _reimbStatus As ReimbCats
    Public Property reimbStatus() As ReimbCats
        Get
            Return _reimbStatus
        End Get
        Set(ByVal value As ReimbCats)
            _reimbStatus = value
        End Set
    End Property

    Dim _leader As String
    Public Property leader() As String
        Get
            Return _leader
        End Get
        Set(ByVal value As String)
            _leader = value
        End Set
    End Property


End Class
