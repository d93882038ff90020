Imports System.Data.SqlClient
''' <summary>
''' Holds one project's fields as string properties, plus class-wide security settings and a query
''' that loads the active projects a given user is a member of.
''' </summary>
Public Class Project
    Private _projid As String = String.Empty
    Private _projName As String = String.Empty
    Private _clientID As String = String.Empty
    Private _projStatus As String = String.Empty
    Private _projStreet As String = String.Empty
    Private _projZip As String = String.Empty
    ''' <summary>
    ''' Shared fields belong to the class, not to an instance: one value per application domain for
    ''' every Project object, kept apart from the same-named fields in ProjectJobCodes.
    ''' </summary>
    Shared _isSecurityOn As Boolean
    Shared _TESecurity As String = String.Empty
    Shared _ELSecurity As String = String.Empty

    Sub New()
    End Sub

    ''' <summary>
    ''' Sets only the ID; every other field stays an empty string until assigned.
    ''' </summary>
    Sub New(ByVal projid As String)
        _projid = projid
    End Sub

    Public Property ProjID() As String
        Get
            Return _projid
        End Get
        Set(ByVal value As String)
            _projid = value
        End Set
    End Property

    Public Property ProjName() As String
        Get
            Return _projName
        End Get
        Set(ByVal value As String)
            _projName = value
        End Set
    End Property

    Public Property ClientID() As String
        Get
            Return _clientID
        End Get
        Set(ByVal value As String)
            _clientID = value
        End Set
    End Property

    Public Property ProjectStatus() As String
        Get
            Return _projStatus
        End Get
        Set(ByVal value As String)
            _projStatus = value
        End Set
    End Property

    Public Property ProjectStreet() As String
        Get
            Return _projStreet
        End Get
        Set(ByVal value As String)
            _projStreet = value
        End Set
    End Property

    Public Property ProjectZip() As String
        Get
            Return _projZip
        End Get
        Set(ByVal value As String)
            _projZip = value
        End Set
    End Property

    Shared Property isSecurityOn() As Boolean
        Get
            Return _isSecurityOn
        End Get
        Set(ByVal value As Boolean)
            _isSecurityOn = value
        End Set
    End Property

    Shared Property TESecurity() As String
        Get
            Return _TESecurity
        End Get
        Set(ByVal value As String)
            _TESecurity = value
        End Set
    End Property

    Shared Property ELSecurity() As String
        Get
            Return _ELSecurity
        End Get
        Set(ByVal value As String)
            _ELSecurity = value
        End Set
    End Property

    ''' <summary>
    ''' Builds one T-SQL string and returns the DataTable that gf_GetDataTableSQL loads for it,
    ''' capped at maxNumberOfRecords rows. Only projects with status Active where pEmployeeID has a
    ''' project_member row come back, and the inner joins drop any project lacking a contact or
    ''' project_address row.
    ''' </summary>
    Shared Function GetProject(ByVal cnGlobal As SqlClient.SqlConnection, ByVal pEmployeeID As String, ByVal pLastUpdated As String, ByVal pWhereClause As String) As DataTable
        Try
            ' ClientID is filled from contact_name, not from an ID column; UseTasksForTime reads 0
            ' when the flag is NULL; a project with several project_address rows appears once per
            ' address row.
            Dim sSQL As String = "SELECT TOP " & maxNumberOfRecords & " Project.project_id AS ProjectID, project_name AS ProjectName, contact_name AS ClientID, project_address1 AS ProjectStreet, Project_Zip AS ProjectZip, ISNULL(flag_use_tasks_for_time, 0) AS UseTasksForTime  FROM project " & _
                                 "INNER JOIN project_member ON project.project_id = project_member.project_id " & _
                                 "INNER JOIN contact C ON project.contact_id = C.contact_id " & _
                                 "INNER JOIN project_address PA ON project.project_id = PA.project_id " & _
                                 "WHERE status='Active' AND project_member.user_id= '" & Replace(pEmployeeID, "'", "''") & "'"
            ' In VB a Nothing string equals "", so Nothing also skips this filter. Rows whose
            ' modify_date is NULL always pass. Single quotes are doubled before quoting, e.g.
            ' O'Hara is sent as 'O''Hara'.
            If pLastUpdated <> "" Then
                sSQL = sSQL & " AND ((project.modify_date > '" & Replace(pLastUpdated, "'", "''") & "') OR (project.modify_date IS NULL))"
            End If
            ' pWhereClause is appended verbatim inside parentheses, so it must be a complete T-SQL
            ' condition over the columns of the joined tables.
            If pWhereClause <> "" Then
                sSQL = sSQL & " AND (" & pWhereClause & ")"
            End If
            Return gf_GetDataTableSQL(sSQL, cnGlobal)
        Catch ex As Exception
            ' Rethrows the original exception unchanged, stack trace included.
            Throw
        End Try
    End Function
End Class
