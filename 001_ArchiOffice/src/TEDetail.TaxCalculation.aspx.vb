' Handles slip selection, grid date changes, receipt links and invoice marking on the time and
' expense detail page, and works out tax rates and totals for a slip. Selecting a grid row loads
' that slip's detail row into a Time_Expense object, fills the panel and grid, and stores the
' object in Session("_timeExpObj"). lnkrcpt_Click and MarkSlipasBilled later read that object back
' from the session. ApplyTax sets tax_method, tax1, tax2 and the tax flags from project_bill and
' project_job_code rows, and SetTotals uses those fields to compute total and total_with_tax.
' gf_GetReciptPath only returns a receipt path that lies inside the project's Expense_Receipts
' folder.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Collections
Imports System.Collections.ArrayList
Imports System.Web
Imports System.Data.DataTable
Imports System.Math
Imports BQTimeLock2015Netx64
Imports System.IO

Partial Public Class TEDetail
  Inherits System.Web.UI.Page

  Protected Sub gridDetails_SelectedIndexChanged(sender As Object, e As EventArgs) Handles gridDetails.SelectedIndexChanged
    _slipID = gridDetails.SelectedDataKey.Value.ToString
    _timeexpenseObj = New Time_Expense
    ' An empty or "0" key skips the load, but a new, empty Time_Expense still replaces the session
    ' object below.
    If (((String.IsNullOrEmpty(_slipID)) OrElse _slipID Is Nothing OrElse _slipID = "0") = False) Then
      ' Only a postback whose source is "selctrowid" records the id, wrapped in single quotes, for
      ' example 'abc'.
      If Request.Form(postEventSourceID).Trim = "selctrowid" Then
        Session("CslipID") = "'" & _slipID & "'"
      End If
      'fill slip details in the time expObj
      _slipDetail = Time_Expense.gf_GetTimeExpenseDetail(Guid.Parse(_slipID))
      ' Leaving here also skips the session assignment at the end, so the previous session object
      ' and flag stay in place.
      If _slipDetail Is Nothing OrElse _slipDetail.Rows.Count = 0 Then
        Exit Sub
      End If
      _row = _slipDetail.Rows(0)
      ' Columns whose names match properties are copied, but the clc_ project fields come from
      ' differently named columns and are set by hand.
      TypeHelper.gf_FillObjectProperties(_timeexpenseObj, _row)
      _timeexpenseObj.clc_project_name = _row("Project_Name").ToString
      _timeexpenseObj.clc_project_number = _row("project_number").ToString
      hdnempRate.Value = _row("cost_rate").ToString
      HiddenProjectName.Value = Guid.Empty.ToString()

      ' Marks the slip as loaded from the database; MarkSlipasBilled exits for slips still in the
      ' New state.
      _timeexpenseObj.State = BoState.Old
      'FIll the Controls 
      fp_InitilizeControl()
      _slipDetail = Nothing
      'FIll data in Grid
      fp_FillTEGrid("ALL")

    End If
    Session("_timeExpObj") = _timeexpenseObj
    _slipinselectdindexchanged = True
  End Sub
  Protected Sub lf_SetTimerSettngs()
    Try
      ' Reads one row only; any error is swallowed and the hidden field keeps its previous value.
      Dim timertbl As DataTable = TypeHelper.gf_GetDataTable("SELECT top(1) invoice_defaults.timer_round_to_minutes FROM invoice_defaults")
      If (Not timertbl Is Nothing AndAlso timertbl.Rows.Count > 0) Then
        HiddenTimerRoundToMinutes.Value = timertbl(0).Item("timer_round_to_minutes")
      End If
    Catch ex As Exception
    End Try
  End Sub
  Protected Sub txtGridDate_TextChanged(sender As Object, e As EventArgs) Handles txtGridDate.TextChanged
    Try
      'Call funstion to fill grid 
      'assign seleted date to gridDate variable
      Session("gridDate") = AOCulture.gf_ConvertToSystemDate(txtGridDate.Text)
      fp_FillTEGrid("ALL")
      ' A new object makes the panel start blank for the newly chosen date; any error in these
      ' steps is ignored.
      Session("_timeExpObj") = New Time_Expense
      'set panel fields to initial state ( Default values)
      fp_InitilizeControl()
      setUserName()

    Catch ex As Exception
    End Try
  End Sub
#Region "Tax Calculation New"
  'Sets total and total with tax into timeexprecord object
  Public Shared Sub SetTotals(oTimeExpense As Time_Expense)
    Dim totlaand2taxes As Decimal = 0
    ' Rate type 1 multiplies hours by rate and rate type 2 takes the rate as a flat amount; any
    ' other type leaves total unchanged. Example: 2.5 hours at 100 gives 250.
    If oTimeExpense.rate_type_id = 1 Then
      oTimeExpense.total = oTimeExpense.hours * oTimeExpense.bill_rate
    ElseIf oTimeExpense.rate_type_id = 2 Then
      oTimeExpense.total = oTimeExpense.bill_rate
    End If
    If oTimeExpense.tax_method Is Nothing Then
      oTimeExpense.tax_method = "no_tax"
    End If
    ' Every method except no_tax, compared case-insensitively, applies tax1. Only two_rates adds
    ' tax2: with tax1 0.05 and tax2 0.07 on 250, the tax is 12.5 + 17.5 = 30.
    If oTimeExpense.tax_method.ToUpper <> "no_tax".ToUpper Then
      totlaand2taxes = oTimeExpense.tax1 * oTimeExpense.total
    End If
    If oTimeExpense.tax_method.ToUpper = "two_rates".ToUpper Then
      totlaand2taxes = totlaand2taxes + (oTimeExpense.tax2 * oTimeExpense.total)
    End If
    ' total_with_tax comes from the unrounded total, and each value is then rounded separately to
    ' 3 decimals.
    oTimeExpense.total_with_tax = oTimeExpense.total + totlaand2taxes
    oTimeExpense.total = Math.Round(oTimeExpense.total, 3)
    oTimeExpense.total_with_tax = Math.Round(oTimeExpense.total_with_tax, 3)
  End Sub
  ''' <summary>
  ''' Returns False only for an empty project_id and True otherwise, even when no project_bill row
  ''' is found.
  ''' </summary>
  Public Shared Function ApplyTax(oRec As Time_Expense) As Boolean
    If oRec.project_id = Guid.Empty Then Return False
    Dim sqlque As String
    Dim dt As DataTable
    Dim jobdt As DataTable
    Dim rowd As DataRow
    Dim tax1rate As Decimal
    Dim tax2rate As Decimal
    ' isnull turns nulls into '' or 0, so the casts below don't meet DBNull.
    sqlque = "select isnull(tax_method,'') as tax_method,isnull(tax_rate_time,0) as tax_rate_time , isnull(tax_rate_exp,0) as tax_rate_exp ,isnull(tax_rate1,0) as tax_rate1,isnull(tax_rate2,0) as tax_rate2 from project_bill where project_id='" & oRec.project_id.ToString() & "'"
    dt = TypeHelper.gf_GetDataTable(sqlque)
    ' A tax method already on the slip wins; the project's method only fills a blank one.
    If String.IsNullOrEmpty(oRec.tax_method) Then
      If (Not dt Is Nothing AndAlso dt.Rows.Count > 0) Then oRec.tax_method = CType(dt(0)("tax_method"), String)
    End If
    If oRec.tax_method Is Nothing OrElse String.IsNullOrEmpty(oRec.tax_method) Then
      oRec.tax_method = "no_tax"
    End If
    'check Tax rate if tax rate  pass in slip current tax rate
    If oRec.tax_method.ToUpper = "no_tax".ToUpper Then
      oRec.tax1 = 0
      oRec.tax2 = 0
      oRec.flag_tax1 = 0
      oRec.flag_tax2 = 0
    Else
      ' A non-zero rate on the slip is kept; zero means the project's rate is used, and that rate
      ' stays 0 when no project row exists.
      If oRec.tax1 = 0 Then
        If (Not dt Is Nothing AndAlso dt.Rows.Count > 0) Then
          Double.TryParse(dt(0)("tax_rate1"), tax1rate)
        End If
      Else
        tax1rate = oRec.tax1
      End If
      If oRec.tax2 = 0 Then
        If (Not dt Is Nothing AndAlso dt.Rows.Count > 0) Then
          Double.TryParse(dt(0)("tax_rate2").ToString(), tax2rate)
        End If
      Else
        tax2rate = oRec.tax2
      End If
      Select Case oRec.tax_method.ToUpper
        Case "no_tax".ToUpper
          oRec.tax1 = 0
          oRec.tax2 = 0
          oRec.flag_tax1 = 0
          oRec.flag_tax2 = 0

        ' Flat rate sets only tax1; tax2 keeps whatever value it had.
        Case "flat_rate".ToUpper
          oRec.tax1 = tax1rate
          oRec.flag_tax1 = 1
          oRec.flag_tax2 = 0
        Case "slip_specific".ToUpper
          ' The lookup runs only when the slip has no tax1. A positive job-code rate wins;
          ' otherwise the project's time rate applies for slip_type_id 1 and its expense rate for
          ' any other type.
          If oRec.tax1 = 0 Then
            sqlque = "SELECT  isnull(PJC.tax_slipspecific_rate,0) as tax_slipspecific_rate " & _
              " FROM 	project_job_code PJC " & _
              "	WHERE  PJC.project_id = '" & oRec.project_id.ToString.Trim & "'" & _
              " AND  PJC.project_job_code_id ='" & oRec.job_code_id.ToString.Trim & "'"
            jobdt = TypeHelper.gf_GetDataTable(sqlque)
            If (Not jobdt Is Nothing AndAlso jobdt.Rows.Count > 0 AndAlso jobdt(0)("tax_slipspecific_rate") > 0) Then
              Decimal.TryParse(jobdt(0)("tax_slipspecific_rate"), oRec.tax1)
              oRec.tax2 = 0
              oRec.flag_tax1 = 1
              oRec.flag_tax2 = 0
            ElseIf (Not dt Is Nothing AndAlso dt.Rows.Count > 0) Then
              If oRec.slip_type_id = 1 Then
                Double.TryParse(dt(0)("tax_rate_time"), oRec.tax1)
              Else
                Double.TryParse(dt(0)("tax_rate_exp"), oRec.tax1)
              End If

            End If
          End If
        Case "two_rates".ToUpper
          sqlque = "SELECT isnull( PJC.tax_tworates_userate1,0) as tax_tworates_userate1, isnull(PJC.tax_tworates_userate2,0) as tax_tworates_userate2 " & _
            " FROM 	project_job_code PJC " & _
            "	WHERE  PJC.ol_client_id = 1" & _
            " AND  PJC.project_id = '" & oRec.project_id.ToString & _
            "' AND  PJC.project_job_code_id =  '" & oRec.job_code_id.ToString & "'"
          jobdt = TypeHelper.gf_GetDataTable(sqlque)
          ' Each rate is switched on separately by its job-code column equal to 1. A non-zero rate
          ' already on the slip is kept, and with no job-code row both rates stay as they are.
          If (Not jobdt Is Nothing AndAlso jobdt.Rows.Count > 0) Then
            If oRec.tax1 = 0 Then
              If jobdt(0)("tax_tworates_userate1") = 1 Then
                oRec.tax1 = tax1rate
                oRec.flag_tax1 = 1
              Else
                oRec.tax1 = 0
                oRec.flag_tax1 = 0
              End If
            End If
            If oRec.tax2 = 0 Then
              If jobdt(0)("tax_tworates_userate2") = 1 Then
                oRec.tax2 = tax2rate
                oRec.flag_tax2 = 1
              Else
                oRec.tax2 = 0
                oRec.flag_tax2 = 0
              End If
            End If
          End If
      End Select
    End If

    Return True
  End Function
#End Region
  ''' <summary>
  ''' Sends the file as an attachment named with the given path; any error is swallowed.
  ''' </summary>
  Private Sub downLoadFile(ByVal filename As String)
    Try
      Response.ContentType = "APPLICATION/OCTET-STREAM"
      Dim Header As String = "Attachment; Filename=""" & filename & """"
      Response.AppendHeader("Content-Disposition", Header)
      Dim Dfile As System.IO.FileInfo = New System.IO.FileInfo(filename)
      Response.TransmitFile(Dfile.FullName)
    Catch ex As Exception
    End Try
  End Sub

  Protected Sub lnkrcpt_Click(sender As Object, e As EventArgs) Handles lnkrcpt.Click
    Try
      ' If the session holds no slip, the exception is caught and the click does nothing.
      Dim path = gf_GetReciptPath(lnkrcpt.Text, CType(Session("_timeExpObj"), Time_Expense).project_id.ToString)
      ' Only in HOST mode with a found path is the file streamed; otherwise the browser's
      ' fp_LaunchDoc receives the JavaScript-encoded path, even when it is empty.
      If Not String.IsNullOrEmpty(path) And HttpContext.Current.Session("Mode") = "HOST" Then
        Document.gf_DownloadFile(Response, path)
      Else
        ClientScript.RegisterStartupScript(Page.[GetType](), "OpenDoc", "<script>fp_LaunchDoc(" + HttpUtility.JavaScriptStringEncode(path, True) + ");</script>")
      End If
    Catch ex As Exception
    End Try
  End Sub
  ''' <summary>
  ''' Returns a path with forward slashes, or an empty string on bad input, a missing folder, a path
  ''' outside the folder or an error. When the file does not exist, no Return runs, so the result is
  ''' Nothing.
  ''' </summary>
  Public Shared Function gf_GetReciptPath(ByVal filename As String, ByVal project_id As String) As String
    Dim res As Boolean
    Dim ResultPath As String
    Try
      If String.IsNullOrEmpty(filename) Or String.IsNullOrEmpty(project_id) Then
        Return String.Empty
      End If
      ResultPath = Document.DocumentPath(project_id, 0)
      ' Avoids a doubled separator: "D:\Docs\" becomes "D:\Docs\Expense_Receipts".
      If ResultPath.EndsWith("/") Or ResultPath.EndsWith("\") = True Then
        ResultPath = ResultPath & "Expense_Receipts"
      Else
        ResultPath = ResultPath & "/Expense_Receipts"
      End If
      res = Directory.Exists(ResultPath)
      If res = False Then
        Return String.Empty
      Else
        Dim receiptFolder As String = ResultPath
        ResultPath = ResultPath & "/" & filename
        ' A filename such as "..\x.pdf" resolves outside receiptFolder and is rejected.
        If Not lf_IsInsideFolder(receiptFolder, ResultPath) Then
          Return String.Empty
        End If
        If System.IO.File.Exists(ResultPath) Then
          Return ResultPath.Replace("\", "/")
        End If
      End If
    Catch ex As Exception
      Return String.Empty
    End Try
  End Function
  Private Shared Function lf_IsInsideFolder(ByVal folder As String, ByVal filePath As String) As Boolean
    ' Adding one separator after trimming stops a sibling folder such as Expense_Receipts2 from
    ' passing the prefix test for Expense_Receipts.
    Dim basePath As String = System.IO.Path.GetFullPath(folder).TrimEnd(System.IO.Path.DirectorySeparatorChar, System.IO.Path.AltDirectorySeparatorChar) & System.IO.Path.DirectorySeparatorChar
    Dim fullPath As String = System.IO.Path.GetFullPath(filePath)
    Return fullPath.StartsWith(basePath, StringComparison.OrdinalIgnoreCase)
  End Function
  ''' <summary>
  ''' Saves only the field names put into ParamList, setting or clearing the slip's invoice link
  ''' from the hidden invoice fields.
  ''' </summary>
  Private Sub MarkSlipasBilled()
    Try

      _timeexpenseObj = Session("_timeExpObj")
      ' Only slips already saved can be updated.
      If _timeexpenseObj Is Nothing OrElse _timeexpenseObj.State = BoState.New Then Exit Sub
      Dim SqlQuery As String
      Dim list As New ArrayList
      Dim completion_image As String
      ' With no invoice chosen, a slip whose invoice method is not HOURLY RATE is detached from
      ' its invoice. Its image is reset to approved or complete, and its invoiced amount is set to
      ' 0.
      If (String.IsNullOrEmpty(hdninvoicid.Value)) Then
        SqlQuery = "SELECT invoice_method FROM invoice WHERE invoice_id = '" & _timeexpenseObj.invoice_id.ToString & "';"
        completion_image = gf_ExecuteQueryScalar(SqlQuery, Session("cnGlobal"))
        ' Concatenating with "" turns a Nothing result into an empty string, so ToUpper can't
        ' throw. For HOURLY RATE the list stays empty, but the update call below still runs.
        If Not (String.Concat(completion_image, "").ToUpper = "HOURLY RATE") Then
          _timeexpenseObj.invoice_id = Guid.Empty
          list.Add("invoice_id")
          _timeexpenseObj.clc_invoice_number = ""
          list.Add("clc_invoice_number")
          If _timeexpenseObj.flag_approved = 1 Then
            _timeexpenseObj.completion_image = "../AO_Images/slip_approved.png"
          Else
            _timeexpenseObj.completion_image = "../AO_Images/slip_complete.png"
          End If
          list.Add("completion_image")
          list.Add("time_expense_id")
          _timeexpenseObj.invoiced_amount = 0
          list.Add("invoiced_amount")

        End If

      Else
        ' A malformed GUID in the hidden field throws here, and the failure message is shown.
        _timeexpenseObj.invoice_id = New Guid(hdninvoicid.Value)
        list.Add("invoice_id")
        _timeexpenseObj.clc_invoice_number = hdninvoiceno.Value
        list.Add("clc_invoice_number")
        _timeexpenseObj.completion_image = "../AO_Images/slip_billed.png"
        list.Add("completion_image")
        list.Add("time_expense_id")
      End If
      _timeexpenseObj.ParamList = list
      _timeexpenseObj.CreateUpdateTimeExpense(True, False)
      Page.ClientScript.RegisterClientScriptBlock(GetType(ContactEdit), "Alert Message", "<script language=Javascript> gf_DisplayUpdateAddMessage(' Slip Updated Successfully.','MID'); </script>")

      fp_InitilizeControl()
      Session("_timeExpObj") = _timeexpenseObj
    Catch ex As Exception
      ' The failure script is only registered outside callbacks.
      If Not Page.IsCallback Then Page.ClientScript.RegisterClientScriptBlock(GetType(ContactEdit), "Alert Message", "<script language=Javascript> gf_DisplayUpdateAddMessage(' Slip could not be updated.','MID'); </script>")
    End Try
  End Sub


  Private Sub lf_SetTaxCustomLable()
    ' Any failing line, such as a missing or null label column, is skipped and the remaining lines
    ' still run.
    On Error Resume Next
    Dim SQLQry As String = "SELECT * FROM tax"
    Dim dt As DataTable = TypeHelper.gf_GetDataTable(SQLQry)
    If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
      lblCstmTaxPST.Text = dt.Rows(0).Item("tax_label1")
      lblCstmTaxGST.Text = dt.Rows(0).Item("tax_label2")
      lblCstmGSTBtm.Text = lblCstmTaxGST.Text & ":"
      lblCstmPSTBtm.Text = lblCstmTaxPST.Text & ":"
      ' Joins the first and second tax labels with "|.", for example "PST|.GST".
      hdnPSTGST.Value = lblCstmTaxPST.Text & "|." & lblCstmTaxGST.Text
    End If
  End Sub
End Class
