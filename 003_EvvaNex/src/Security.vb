''' <summary>
''' Answers whether one user holds one privilege by loading all of that user's privilege rows and
''' then searching them in memory. A Security object keeps the connection string and user Guid from
''' its constructor, and each gf_GetOneSecurity call creates its own connection, passes it to
''' gf_GetDataTable and disposes it afterwards. SecModules values stand for privilege category
''' names.
''' </summary>
Public Class Security
    Private sMainSQL As String = "SELECT  SP.code,SPC.name, ISNULL(is_allowed, 0) as is_allowed  FROM user_security_privilege USP INNER JOIN security_privilege SP ON  USP.security_privilege_id = SP.security_privilege_id" & _
                                   " INNER JOIN  security_privilege_category SPC ON SP.security_privilege_category_id = SPC.security_privilege_category_id WHERE user_id = '##userId##' ORDER BY SPC.name, SP.code ASC"
    Private _connectionString As String
    Private _userId As Guid
    Public Enum SecModules
        System
        Contacts
        Documents
        Calendar
        Notes
        Projects
        ProjectChecklists
        BillingPayments
        Reports
        TimeExpense
        RFIs
        Submittals
        Drawings
        Charts
        Preferances
    End Enum

    Sub New(connectionString As String, userId As Guid)
        _connectionString = connectionString
        _userId = userId
    End Sub

    Function gf_GetOneSecurity(ByVal sModule As SecModules, ByVal sCode As String) As Boolean
        Dim cn As SqlClient.SqlConnection
        Dim dtSecurity As New DataTable
        Dim drSecurity() As DataRow
        Dim sModuleName As String

        gf_GetOneSecurity = False

        sModuleName = sModule.ToString
        cn = New SqlClient.SqlConnection(_connectionString)

        Try
            ' Three enum names map to different category names; the rest are used as spelled, e.g.
            ' Projects.
            If sModuleName = "TimeExpense" Then
                sModuleName = "Time & Expense"
            ElseIf sModuleName = "BillingPayments" Then
                sModuleName = "Billing & Payments"
            ElseIf sModuleName = "ProjectChecklists" Then
                sModuleName = "Project Tasks"
            End If

            ' Guid.ToString fills ##userId## with the hyphenated 36-character form; sCode gets
            ' doubled quotes to fit DataTable.Select syntax.
            dtSecurity = gf_GetDataTable(sMainSQL.Replace("##userId##", _userId.ToString), cn)
            drSecurity = dtSecurity.Select("name = '" & sModuleName & "' AND code = '" & Replace(sCode, "'", "''") & "'")
            ' No matching row leaves the result False; otherwise the first match decides, and any
            ' nonzero is_allowed becomes True after the -1 multiply.
            If drSecurity.Length > 0 Then
                gf_GetOneSecurity = drSecurity(0).Item("is_allowed") * -1
            End If

        Catch ex As Exception
            Throw
        Finally
            cn.Dispose()
        End Try

    End Function

End Class
