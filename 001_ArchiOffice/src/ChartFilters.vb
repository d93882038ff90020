' Saves and reloads one user's chart filter settings in the chartFilters table. The property
' setters fill fields that saveChartFilters copies into a single row, which is updated if found
' and inserted if not, through a data adapter and the connection kept in session state.
' LoadFilterData reads the saved Dashboard row for the session user and a chart, and turns its
' columns into a chartRTFilters object. That object holds resolved dates, split selection lists,
' summary captions and a hasFilters flag. The two methods are independent: loading does not use
' the instance fields.
Imports System.Web

Public Class ChartFilters
    Private _chart_filter_id As Guid
    Private _user_id As Guid
    Private _ol_client_id As Integer
    Private _chart_id As Guid
    Private _datefrom As Nullable(Of Date)
    Private _dateto As Nullable(Of Date)
    Private _employee As String
    Private _formName As String
    Private _flagExcludeCurMonth As Integer
    Private _chargeStatus As Integer
    Private _reimbStatus As Integer
    Private _departments As String
    Private _filterRange As String
    Private _flagActiveProjects As Integer
    Private _leaderFilter As String

    Public Property chart_filter_id() As Guid
        Get
            Return Me._chart_filter_id
        End Get
        Set(ByVal value As Guid)
            Me._chart_filter_id = value
        End Set
    End Property

    Public Property user_id() As Guid
        Get
            Return Me._user_id
        End Get
        Set(ByVal value As Guid)
            Me._user_id = value
        End Set
    End Property

    Public Property ol_client_id() As Integer
        Get
            Return Me._ol_client_id
        End Get
        Set(ByVal value As Integer)
            Me._ol_client_id = value
        End Set
    End Property

    Public Property chart_id() As Guid
        Get
            Return Me._chart_id
        End Get
        Set(ByVal value As Guid)
            Me._chart_id = value
        End Set
    End Property

    Public Property datefrom() As Nullable(Of Date)
        Get
            Return Me._datefrom
        End Get
        Set(ByVal value As Nullable(Of Date))
            Me._datefrom = value
        End Set
    End Property

    Public Property dateto() As Nullable(Of Date)
        Get
            Return Me._dateto
        End Get
        Set(ByVal value As Nullable(Of Date))
            Me._dateto = value
        End Set
    End Property

    Public Property employee() As String
        Get
            Return Me._employee
        End Get
        Set(ByVal value As String)
            Me._employee = value
        End Set
    End Property

    Public Property formName() As String
        Get
            Return Me._formName
        End Get
        Set(ByVal value As String)
            Me._formName = value
        End Set
    End Property


    Public Property flagExcludeCurMonth() As Integer
        Get
            Return Me._flagExcludeCurMonth
        End Get
        Set(ByVal value As Integer)
            Me._flagExcludeCurMonth = value
        End Set
    End Property


    Public Property chargeStatus() As Integer
        Get
            Return Me._chargeStatus
        End Get
        Set(ByVal value As Integer)
            Me._chargeStatus = value
        End Set
    End Property
    Public Property reimbStatus() As Integer
        Get
            Return Me._reimbStatus
        End Get
        Set(ByVal value As Integer)
            Me._reimbStatus = value
        End Set
    End Property

    Public Property departments() As String
        Get
            Return Me._departments
        End Get
        Set(ByVal value As String)
            Me._departments = value
        End Set
    End Property

    Public Property flagActiveProjects() As Integer
        Get
            Return Me._flagActiveProjects
        End Get
        Set(ByVal value As Integer)
            Me._flagActiveProjects = value
        End Set
    End Property
    Public Property filterRange() As String
        Get
            Return Me._filterRange
        End Get
        Set(ByVal value As String)
            Me._filterRange = value
        End Set
    End Property

    Public Property leaderFilter() As String
        Get
            Return Me._leaderFilter
        End Get
        Set(ByVal value As String)
            Me._leaderFilter = value
        End Set
    End Property
    ''' <summary>
    ''' Left public and alive after saveChartFilters returns, so the caller can still reach the
    ''' adapter, dataset, table and command builder used by the last save.
    ''' </summary>
    Public _da_ChartFilter As System.Data.SqlClient.SqlDataAdapter = Nothing
    Public _ds_ChartFilter As System.Data.DataSet = Nothing
    Public _dt_ChartFilter As System.Data.DataTable = Nothing
    Public cb_chartFilter As System.Data.SqlClient.SqlCommandBuilder = Nothing


    ''' <summary>
    ''' Upserts the filter row matched by user, chart and form name. formName must be set first,
    ''' because it is upper-cased for the lookup. The method returns True on success, and any
    ''' database error surfaces as an exception instead.
    ''' </summary>
    Function saveChartFilters(ByVal sUser_id As String, ByVal sChartID As String) As Boolean


        ' The form name is compared in upper case on both sides, so "dashboard" and "Dashboard"
        ' find the same row.
        Dim sSQL As String = "SELECT * FROM chartFilters WHERE user_id = @user_id AND chart_id = @chart_id and upper(form_Name)=@form_name"

        ' Uses the shared connection stored under "cnGlobal" in the current session. A Nothing
        ' user or chart id is sent as an empty string instead of failing.
        Dim cmdSelect As New System.Data.SqlClient.SqlCommand(sSQL, CType(HttpContext.Current.Session("cnGlobal"), System.Data.SqlClient.SqlConnection))
        cmdSelect.Parameters.AddWithValue("@user_id", If(sUser_id, ""))
        cmdSelect.Parameters.AddWithValue("@chart_id", If(sChartID, ""))
        cmdSelect.Parameters.AddWithValue("@form_name", _formName.ToUpper())

        _da_ChartFilter = New System.Data.SqlClient.SqlDataAdapter(cmdSelect)
        _ds_ChartFilter = New System.Data.DataSet
        _da_ChartFilter.Fill(_ds_ChartFilter)
        ' The builder derives the INSERT and UPDATE commands from this SELECT, so the table must
        ' expose a key column for the later Update to work.
        cb_chartFilter = New System.Data.SqlClient.SqlCommandBuilder(_da_ChartFilter)
        Dim _dr_ChartFilter As System.Data.DataRow

        ' If the lookup matches more than one row, only the first is edited. With no match a
        ' detached new row is used and added at the end.
        If _ds_ChartFilter.Tables(0).Rows.Count > 0 Then
            _dr_ChartFilter = _ds_ChartFilter.Tables(0).Rows(0)
        Else
            _dr_ChartFilter = _ds_ChartFilter.Tables(0).NewRow()
        End If


        With _dr_ChartFilter
            .BeginEdit()
            ' Comparing a Guid to Nothing compares it to Guid.Empty, so the id is written only
            ' when non-empty.
            If _chart_filter_id <> Nothing Then
                .Item("chart_filter_id") = _chart_filter_id
            End If
            If _filterRange <> Nothing Then
                .Item("filter_range") = _filterRange
            End If

            If _user_id <> Nothing Then
                .Item("user_id") = _user_id
            End If

            ' Comparing an Integer to Nothing compares it to 0, so a client id of 0 leaves the
            ' column unchanged.
            If _ol_client_id <> Nothing Then
                .Item("ol_client_id") = _ol_client_id
            End If

            ' An empty chart id falls to the ElseIf branch and is still written explicitly as
            ' Guid.Empty, unlike the other Guid fields.
            If _chart_id <> Nothing Then
                .Item("chart_id") = _chart_id
            ElseIf _chart_id = Guid.Empty Then
                .Item("chart_id") = Guid.Empty
            End If

            ' An unset Nullable date clears the column to DBNull, so saving without dates erases
            ' previously stored ones.
            If Not _datefrom.HasValue Then
                .Item("datefrom") = DBNull.Value
            Else
                .Item("datefrom") = _datefrom
            End If

            If Not _dateto.HasValue Then
                .Item("dateto") = DBNull.Value
            Else
                .Item("dateto") = _dateto
            End If

            ' Null strings keep the stored value. An empty string is written and overwrites it.
            If Not _formName Is Nothing Then
                .Item("form_name") = _formName
            End If

            If Not _employee Is Nothing Then
                .Item("userfilter") = _employee
            End If


            ' An Integer always passes IsNumeric, so this and the other status and flag columns
            ' are written on every save, including a value of 0.
            If IsNumeric(_flagExcludeCurMonth) Then
                .Item("flagExcludeCurMonth") = _flagExcludeCurMonth
            End If
            If IsNumeric(_reimbStatus) Then
                .Item("reimbStatus") = _reimbStatus
            End If
            If IsNumeric(_chargeStatus) Then
                .Item("chargeStatus") = _chargeStatus
            End If
            ''userfilter	datefrom	dateto	form_name	departmentfilter	flagActiveProjects	leaderFilter	filter_range	flagExcludeCurMonth	reimbStatus	chargeStatus	departmentFilter
            If Not _departments Is Nothing Then
                .Item("departmentfilter") = _departments
            End If

            If IsNumeric(_flagActiveProjects) Then
                .Item("flagActiveProjects") = _flagActiveProjects
            End If

            If Not _leaderFilter Is Nothing Then
                .Item("leaderFilter") = _leaderFilter
            End If


            .EndEdit()

            ' No rows means a new row was built above and must be attached to the table before
            ' Update can insert it. An existing row is already in the table and is updated in
            ' place.
            If _ds_ChartFilter.Tables(0).Rows.Count <= 0 Then
                _ds_ChartFilter.Tables(0).Rows.Add(_dr_ChartFilter)
            End If
            _da_ChartFilter.Update(_ds_ChartFilter)
            Return True
        End With

    End Function

  ''' <summary>
  ''' Builds the runtime filter for one Dashboard chart from the session user's saved row. It
  ''' returns Nothing when there is no session user. If no row exists, it returns an object with
  ''' hasFilters False.
  ''' </summary>
  Public Function LoadFilterData(ByVal chart_id As String) As chartRTFilters

        Dim objchartRTFilters As New chartRTFilters


        objchartRTFilters.hasFilters = False

        If HttpContext.Current.Session("gs_user_id") Is Nothing Then
            Return Nothing
        End If
        'trae todos los filter posibles
        Dim sSQL As String = "SELECT * FROM ChartFilters where user_id = '" + HttpContext.Current.Session("gs_user_id").ToString.Replace("'", "''") + "' AND " + _
            " form_name='Dashboard' AND  chart_id = '" + chart_id.Replace("'", "''") + "'"
        Dim dtChartfilter As New DataTable
        ' The user id and chart id are placed into the query text with single quotes doubled.
        dtChartfilter = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), System.Data.SqlClient.SqlConnection), sSQL)

        ' Only the first returned row is read. Appending "" turns DBNull columns into empty
        ' strings throughout the checks below.
        If dtChartfilter IsNot Nothing AndAlso dtChartfilter.Rows.Count > 0 Then

            ''fias de fechas
            If dtChartfilter.Rows(0)("filter_range") & "" <> "" AndAlso _
                 dtChartfilter.Rows(0)("filter_range") & "" <> "Custom" AndAlso _
                 dtChartfilter.Rows(0)("filter_range") & "" <> "-None-" Then

                ' A named range, meaning anything other than blank, "Custom" or "-None-", is
                ' resolved by gp_selStaticDate into start and end dates at load time. Stored
                ' dateFrom and dateTo are ignored in that case.
                Dim sStartDateFld As Date
                Dim sEndDateFld As Date
                gp_selStaticDate(dtChartfilter.Rows(0)("filter_range") & "", sStartDateFld, sEndDateFld)

                objchartRTFilters.fromDate = AOCulture.gf_ConvertToSystemDate(sStartDateFld)
                objchartRTFilters.toDate = AOCulture.gf_ConvertToSystemDate(sEndDateFld)
                objchartRTFilters.hasFilters = True
            Else
                ' For Custom, none or blank, the stored dates are used directly. Each one that is
                ' present turns on hasFilters on its own.
                If dtChartfilter.Rows(0)("dateFrom") & "" <> "" Then
                    objchartRTFilters.fromDate = CDate(dtChartfilter.Rows(0)("dateFrom"))
                    objchartRTFilters.hasFilters = True
                End If
                If dtChartfilter.Rows(0)("dateTo") & "" <> "" Then
                    objchartRTFilters.toDate = CDate(dtChartfilter.Rows(0)("dateTo"))
                    objchartRTFilters.hasFilters = True
                End If
            End If
            ' Only a non-empty value other than "0" sets excludeCurrMonth. For example, "1"
            ' becomes True, and "0" leaves the default.
            If dtChartfilter.Rows(0)("flagExcludeCurMonth") & "" <> "" AndAlso dtChartfilter.Rows(0)("flagExcludeCurMonth") & "" <> "0" Then
                objchartRTFilters.excludeCurrMonth = CBool(dtChartfilter.Rows(0)("flagExcludeCurMonth"))
                objchartRTFilters.hasFilters = True
            End If
            Dim sUserFilter As String = ""
            sUserFilter = dtChartfilter.Rows(0)("userfilter") & ""
            If sUserFilter <> "" Then
                ' The user filter is a comma-separated list. For example, "a,b,c" adds three
                ' entries and sets the caption to "3 User(s) Selected". Each pass rebuilds the
                ' same caption.
                For index = 0 To sUserFilter.Split(",").Length - 1
                    Try
                        ' For these four chart ids the entries go to listPrincipal with a
                        ' "Principal(s)" caption. Every other chart uses listUsers, yet both
                        ' captions are stored in principal.
                        If chart_id.ToUpper = "00000000-0000-0000-0000-000000000000" Or
                            chart_id.ToUpper = "DE8315BC-5331-4B88-BAF3-D5A51A4C8D3D" Or
                              chart_id.ToUpper = "969EA518-5D3C-4FC1-AAF7-629D435A1206" Or
                              chart_id.ToUpper = "3B3B98B5-875A-40C0-8699-CFB5E29BA0A7" Then
                            objchartRTFilters.principal = CStr(sUserFilter.Split(",").Length) + " Principal(s) Selected"
                            If objchartRTFilters.listPrincipal Is Nothing Then
                                objchartRTFilters.listPrincipal = New List(Of String)
                            End If
                            objchartRTFilters.listPrincipal.Add(sUserFilter.Split(",")(index))
                        Else
                            objchartRTFilters.principal = CStr(sUserFilter.Split(",").Length) + " User(s) Selected"
                            If objchartRTFilters.listUsers Is Nothing Then
                                objchartRTFilters.listUsers = New List(Of String)
                            End If
                            objchartRTFilters.listUsers.Add(sUserFilter.Split(",")(index))
                        End If
                    Catch ex As Exception

                    End Try

                    ' hasFilters is set on every pass, even if that entry's Try block failed.
                    objchartRTFilters.hasFilters = True
                Next
            End If

            Dim sDepartmentFilter As String = ""
            sDepartmentFilter = dtChartfilter.Rows(0)("departmentfilter") & ""
            If sDepartmentFilter <> "" Then

                Try
                    ' The caption counts the split parts. The single Try block means one failure
                    ' stops adding the remaining departments.
                    objchartRTFilters.department = CStr(sDepartmentFilter.Split(",").Length) + " Department(s) Selected"
                    For index = 0 To sDepartmentFilter.Split(",").Length - 1
                        If objchartRTFilters.listDepartment Is Nothing Then
                            objchartRTFilters.listDepartment = New List(Of String)
                        End If
                        objchartRTFilters.listDepartment.Add(sDepartmentFilter.Split(",")(index))
                        objchartRTFilters.hasFilters = True
                    Next
                Catch ex As Exception

                End Try

            End If
            ' Works the same way as flagExcludeCurMonth: blank or "0" leaves activeProjects unset,
            ' and any other value is converted with CBool.
            If dtChartfilter.Rows(0)("flagActiveProjects") & "" <> "" AndAlso dtChartfilter.Rows(0)("flagActiveProjects") & "" <> "0" Then
                objchartRTFilters.activeProjects = CBool(dtChartfilter.Rows(0)("flagActiveProjects"))
                objchartRTFilters.hasFilters = True
            End If

            ' This is a case-sensitive substring test of chart_id against a space-separated list
            ' of two lowercase ids, not an exact match. These status values do not change
            ' hasFilters.
            If "281cd783-2a42-4f31-adab-7f29cc6c61ca 8f517a2f-664d-493f-8126-39b14deeb9be".Contains(chart_id) Then
                If dtChartfilter.Rows(0)("ChargeStatus") IsNot Nothing Then
                    objchartRTFilters.chargeStatus = dtChartfilter.Rows(0)("ChargeStatus")
                End If
                ' reimbStatus applies only when chart_id is part of the first id in the list
                ' above. chargeStatus applies to both.
                If "281cd783-2a42-4f31-adab-7f29cc6c61ca".Contains(chart_id) Then
                    If dtChartfilter.Rows(0)("reimbStatus") IsNot Nothing Then
                        objchartRTFilters.reimbStatus = dtChartfilter.Rows(0)("reimbStatus")
                    End If
                End If

            End If
            Dim sLeaderFilter As String = ""
            sLeaderFilter = dtChartfilter.Rows(0)("leaderFilter") & ""
            ' Leader selections follow the department pattern: a count caption, one list entry per
            ' comma-separated part, and all of it inside one Try block.
            If sLeaderFilter <> "" Then
                Try
                    objchartRTFilters.leader = CStr(sLeaderFilter.Split(",").Length) + " Leader(s) Selected"
                    For index = 0 To sLeaderFilter.Split(",").Length - 1
                        If objchartRTFilters.listLeader Is Nothing Then
                            objchartRTFilters.listLeader = New List(Of String)
                        End If
                        objchartRTFilters.listLeader.Add(sLeaderFilter.Split(",")(index))
                        objchartRTFilters.hasFilters = True
                    Next
                Catch ex As Exception

                End Try

            End If
        End If

        ' When no row was found, the object still has hasFilters False and empty selection lists.
        Return objchartRTFilters

    End Function
End Class
