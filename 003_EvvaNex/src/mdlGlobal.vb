Imports System.Data.SqlClient
Imports System.Globalization

''' <summary>
''' Data, settings, security, sign-in, linked file and work flow helpers that GlobalProc, the data
''' classes and WorkFlow call. Every helper opens the connection it is given when it is closed and
''' leaves it open, so a caller can run its own command on that connection afterwards.
''' </summary>
Public Module mdlGlobal

    ''' <summary>Work flow actions a client sends with a submittal (WorkFlow.WorkFlowAction).</summary>
    Public Enum WorkFlowActionType
        Submitted = 1
        Approved = 2
        Rejected = 3
    End Enum

    ''' <summary>The Guid in a text, or Nothing (NULL) when it holds none.</summary>
    Private Function AsGuid(ByVal pText As String) As Object
        Dim value As Guid
        If Guid.TryParse(pText & "", value) Then Return value
        Return Nothing
    End Function

    Private Sub OpenIfClosed(ByVal pCN As SqlConnection)
        If pCN.State <> ConnectionState.Open Then pCN.Open()
    End Sub

    Private Function NewCommand(ByVal pSQL As String, ByVal pCN As SqlConnection, ByVal ParamArray pValues() As Object) As SqlCommand
        ' Values bind in order to @p0, @p1, ...; Nothing binds as NULL.
        Dim cmd As New SqlCommand(pSQL, pCN)
        For i As Integer = 0 To pValues.Length - 1
            cmd.Parameters.AddWithValue("@p" & i, If(pValues(i), DBNull.Value))
        Next
        OpenIfClosed(pCN)
        Return cmd
    End Function

    Private Function GetTable(ByVal pSQL As String, ByVal pCN As SqlConnection, ByVal ParamArray pValues() As Object) As DataTable
        Dim dt As New DataTable
        Using da As New SqlDataAdapter(NewCommand(pSQL, pCN, pValues))
            da.Fill(dt)
        End Using
        Return dt
    End Function

    ''' <summary>Returns the first column of the first row as text; "" for no row, NULL or an error.</summary>
    Public Function gf_ExecuteQueryScalar(ByVal pString As String, Optional ByRef pCN As SqlConnection = Nothing) As String
        Try
            Dim result As Object = NewCommand(pString, pCN).ExecuteScalar()
            If result Is Nothing OrElse IsDBNull(result) Then Return String.Empty
            Return result.ToString()
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

    ''' <summary>Runs a statement and returns the rows it touched, or -1 when it fails.</summary>
    Public Function gf_ExecuteQuery(ByVal pString As String, Optional ByRef pCN As SqlConnection = Nothing) As Integer
        Try
            Return NewCommand(pString, pCN).ExecuteNonQuery()
        Catch ex As Exception
            Return -1
        End Try
    End Function

    ''' <summary>Fills a table from a query; Nothing when the query fails.</summary>
    Public Function gf_GetDataTable(ByVal pString As String, Optional ByRef pCN As SqlConnection = Nothing) As DataTable
        Try
            Return GetTable(pString, pCN)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Finds an active user by logon and turns UID into that user's user_id. A data file without a
    ''' product code serves no one.
    ''' </summary>
    Public Function gf_IsWebUser(ByRef UID As String, ByVal ProdCode As String, ByRef RtnStatusMsg As String, ByVal cnGlobal As SqlConnection) As Boolean
        If String.IsNullOrEmpty(ProdCode) Then
            RtnStatusMsg = "This data file has no product code."
            Return False
        End If
        Dim dt As DataTable = GetTable("SELECT user_id, ISNULL(is_active, 0) AS is_active, status FROM user_table WHERE user_logon = @p0 AND ISNULL(is_deleted, 0) = 0", cnGlobal, UID)
        If dt.Rows.Count = 0 Then
            RtnStatusMsg = "Invalid User ID or Password."
            Return False
        End If
        If CInt(dt.Rows(0)("is_active")) = 0 OrElse dt.Rows(0)("status").ToString() <> "Active" Then
            RtnStatusMsg = "This user is not active."
            Return False
        End If
        UID = dt.Rows(0)("user_id").ToString()
        Return True
    End Function

    ''' <summary>Compares the password with the one stored for the user_id in UID.</summary>
    Public Function gf_IsValidBQPassword(ByVal UID As String, ByVal PWD As String, ByRef RtnStatusMsg As String, ByVal cnGlobal As SqlConnection) As Boolean
        Dim dt As DataTable = GetTable("SELECT ISNULL(user_password, '') AS user_password FROM user_table WHERE user_id = @p0", cnGlobal, AsGuid(UID))
        If dt.Rows.Count > 0 AndAlso dt.Rows(0)("user_password").ToString() = PWD Then Return True
        RtnStatusMsg = "Invalid User ID or Password."
        Return False
    End Function

    ''' <summary>
    ''' Full path of the receipt linked to a slip: the file named in clc_display_receipt_attached,
    ''' in pOnlineUploadPath when given, else in the project's Expense_Receipts folder.
    ''' "" when the slip has no receipt or the project has no folder.
    ''' </summary>
    Public Function gf_GetAttachementFilePath(ByVal pLinkedFileID As String, ByVal cnGlobal As SqlConnection, Optional ByVal pOnlineUploadPath As String = "") As String
        Dim dt As DataTable = GetTable("SELECT project_id, clc_display_receipt_attached FROM time_expense WHERE time_expense_id = @p0 AND ISNULL(flag_receipt, 0) = 1", cnGlobal, AsGuid(pLinkedFileID))
        If dt.Rows.Count = 0 OrElse dt.Rows(0)("clc_display_receipt_attached").ToString() = "" Then Return String.Empty
        Dim sFolder As String = pOnlineUploadPath
        If sFolder = "" Then
            sFolder = GlobalProc.get_DocumentPath(dt.Rows(0)("project_id").ToString(), cnGlobal)
            If String.IsNullOrEmpty(sFolder) Then Return String.Empty
            sFolder &= "Expense_Receipts"
        End If
        Return IO.Path.Combine(sFolder, dt.Rows(0)("clc_display_receipt_attached").ToString())
    End Function

    ''' <summary>Marks a slip of the given entry type (slip_type_id) as having the receipt pFileName.</summary>
    Public Function gf_UpdateTEELFromLinkedFiles(ByVal psLinkedID As String, ByVal pFileName As String, ByVal psEntryType As String, ByVal cnGlobal As SqlConnection) As Boolean
        Dim sSQL As String = "UPDATE time_expense SET flag_receipt = @p0, clc_display_receipt_attached = @p1, modify_date = @p2 " &
                             "WHERE time_expense_id = @p3 AND ISNULL(slip_type_id, 1) = @p4"
        Return NewCommand(sSQL, cnGlobal, If(String.IsNullOrEmpty(pFileName), 0, 1), If(String.IsNullOrEmpty(pFileName), Nothing, pFileName), Now, AsGuid(psLinkedID), CInt(psEntryType)).ExecuteNonQuery() > 0
    End Function

    ''' <summary>Reads a global setting from AOSTable; the default when it is missing or blank.</summary>
    Public Function gf_GetSettings(ByVal sParamName As String, ByVal sDefaultValue As String, ByVal cnGlobal As SqlConnection) As String
        Dim dt As DataTable = GetTable("SELECT ParamValue FROM AOSTable WHERE ParamName = @p0", cnGlobal, sParamName)
        If dt.Rows.Count = 0 OrElse dt.Rows(0)(0).ToString() = "" Then Return sDefaultValue
        Return dt.Rows(0)(0).ToString()
    End Function

    ''' <summary>
    ''' Builds the user's privileges over all categories: "|" before each is_allowed value (category
    ''' and code order); moduleStr gets the category names, "|"-separated. pAllowAll gives 1 for all.
    ''' </summary>
    Public Sub gf_getSecuritySettings(ByVal userCategory As String, ByVal UserID As String, ByRef ReturnString As String, ByRef moduleStr As String, ByVal objConn As SqlConnection, ByVal pAllowAll As Boolean)
        Dim dt As DataTable = GetTable("SELECT SPC.name, SP.code, ISNULL(USP.is_allowed, 0) AS is_allowed FROM user_security_privilege USP " &
                                       "INNER JOIN security_privilege SP ON USP.security_privilege_id = SP.security_privilege_id " &
                                       "INNER JOIN security_privilege_category SPC ON SP.security_privilege_category_id = SPC.security_privilege_category_id " &
                                       "WHERE USP.user_id = @p0 ORDER BY SPC.name, SP.code ASC", objConn, AsGuid(UserID))
        ReturnString = String.Empty
        moduleStr = String.Empty
        Dim lastModule As String = Nothing
        For Each dr As DataRow In dt.Rows
            ReturnString &= "|" & If(pAllowAll, "1", dr("is_allowed").ToString())
            If dr("name").ToString() <> lastModule Then
                lastModule = dr("name").ToString()
                moduleStr &= If(moduleStr = "", "", "|") & lastModule
            End If
        Next
    End Sub

    ''' <summary>Security is on when the company uses secured login (ol_client.flag_secure_login).</summary>
    Public Function isSecurityOn(ByVal objConn As SqlConnection) As Boolean
        Return gf_ExecuteQueryScalar("SELECT ISNULL(flag_secure_login, 0) FROM ol_client", objConn) = "1"
    End Function

    ''' <summary>True when field sBitIndex (0-based) of a "|"-separated security string is 1.</summary>
    Public Function GetSecurityElement(ByVal sSecurity As String, ByVal sBitIndex As Integer, Optional ByVal iSecurityMaxLength As Integer = 100) As Boolean
        Dim fields() As String = (sSecurity & "").Split("|"c)
        If sBitIndex < 0 OrElse sBitIndex >= Math.Min(fields.Length, iSecurityMaxLength) Then Return False
        Return fields(sBitIndex).Trim() = "1"
    End Function

    ''' <summary>Writes a US-format number ("1234.5") in the current culture; other text comes back as given.</summary>
    Public Function ConvertUSNumToGlobalDecimal(ByVal pUSNumberValue As String) As String
        Dim value As Decimal
        If Decimal.TryParse(pUSNumberValue, NumberStyles.Any, CultureInfo.InvariantCulture, value) Then
            Return value.ToString(CultureInfo.CurrentCulture)
        End If
        Return pUSNumberValue
    End Function

    ''' <summary>Trims characters with codes of 32 or less (nulls from the INI reader included) at both ends.</summary>
    Public Function MyTrim(ByVal inString As String) As String
        Return (inString & "").Trim(Enumerable.Range(0, 33).Select(Function(c) ChrW(c)).ToArray())
    End Function

    ''' <summary>Decrypts a value the Admin app wrote to the INI with DoEncrypt (PWD, ProdCode).</summary>
    Public Function DoDecrypt(ByVal StringPassed As String) As String
        Return ArchiOfficeAdmin.mdlGProc.DoDecrypt(StringPassed)
    End Function

    ''' <summary>
    ''' Resolves "[[Project Manager]]", "[[Client Manager]]" or "[[My Manager]]" to the user_id of
    ''' the member with that role on the slip's project; "" when there is none.
    ''' </summary>
    Public Function gp_GetSubmitToID(ByVal pSentTo As String, ByVal pEmployeeID As String, ByVal pLinkedRecordID As String, ByVal pEntryType As String, ByVal cnGlobal As SqlConnection) As String
        Dim role As String = pSentTo.Replace("[[", "").Replace("]]", "")
        Dim dt As DataTable = GetTable("SELECT TOP 1 PM.user_id FROM project_member PM INNER JOIN time_expense TE ON TE.project_id = PM.project_id " &
                                       "WHERE TE.time_expense_id = @p0 AND (PM.member_role = @p1 OR PM.member_role = @p2) " &
                                       "AND (@p3 IS NULL OR PM.user_id <> @p3)", cnGlobal, AsGuid(pLinkedRecordID), role, role.Replace(" ", ""), AsGuid(pEmployeeID))
        If dt.Rows.Count = 0 Then Return String.Empty
        Return dt.Rows(0)(0).ToString()
    End Function

    ''' <summary>Records one work flow step for a time or expense entry in the work_flow table.</summary>
    Public Function gf_WriteToWorkFlow(ByVal pLinkedRecordID As String, ByVal pEntryType As Integer, ByVal pWorkFlowAction As Integer, ByVal pActionBy As String,
                                       ByVal pSentTo As String, ByVal pNotes As String, ByVal pWorkFlowType As String, ByVal pActionDate As Object,
                                       ByVal pDueDate As Object, ByVal pSubject As String, ByVal pPriority As Integer, ByVal pTransaction As SqlTransaction,
                                       ByVal cnGlobal As SqlConnection) As Boolean
        Dim sSQL As String = "INSERT INTO work_flow (work_flow_id, linked_record_id, entry_type, work_flow_action, action_by, sent_to, notes, work_flow_type, action_date, due_date, subject, priority) " &
                             "VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10, @p11)"
        Dim cmd As SqlCommand = NewCommand(sSQL, cnGlobal, Guid.NewGuid(), AsGuid(pLinkedRecordID), pEntryType, pWorkFlowAction, AsGuid(pActionBy), pSentTo, pNotes, pWorkFlowType,
                                           If(pActionDate, Now), pDueDate, pSubject, pPriority)
        cmd.Transaction = pTransaction
        Return cmd.ExecuteNonQuery() = 1
    End Function

    ''' <summary>
    ''' Carries a work flow step onto the slip: a submittal names the approver (approved_by_id), an
    ''' approval marks the slip approved, a rejection takes the approval back.
    ''' </summary>
    Public Sub gf_UpdateTEELFromWorkFlow(ByVal pLinkedRecordID As String, ByVal pEntryType As String, ByVal pWorkFlowAction As Integer, ByVal pSentTo As String, ByVal cnGlobal As SqlConnection)
        Dim sSet As String
        Select Case pWorkFlowAction
            Case WorkFlowActionType.Approved
                sSet = "flag_approved = 1, approved_by_id = ISNULL(@p0, approved_by_id), approved_date = @p1, completion_image = '../AO_Images/slip_approved.png'"
            Case WorkFlowActionType.Rejected
                sSet = "flag_approved = 0, approved_by_id = @p0, approved_date = NULL, completion_image = CASE WHEN charge_status_id = 0 THEN '../AO_Images/slip_nocharge.png' ELSE '../AO_Images/slip_complete.png' END"
            Case Else
                sSet = "flag_approved = 0, approved_by_id = @p0"
        End Select
        NewCommand("UPDATE time_expense SET " & sSet & ", modify_date = @p1 WHERE time_expense_id = @p2 AND ISNULL(slip_type_id, 1) = @p3",
                   cnGlobal, AsGuid(pSentTo), Now, AsGuid(pLinkedRecordID), CInt(pEntryType)).ExecuteNonQuery()
    End Sub

End Module
