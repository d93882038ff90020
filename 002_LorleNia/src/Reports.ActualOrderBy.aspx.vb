#Region "Imports statements"
' All imports statements must appear before any declarations (like namespaces and classes)
Imports System.Collections.Generic
Imports System.Data.SqlClient
Imports System.Net.Mail
Imports System.Security.Cryptography
Imports System.Web
Imports System.Web.Script.Serialization
Imports BQTimeLock
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared


#End Region

Partial Public Class Reports
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Turns a report page's sort choice into the text of an SQL ORDER BY list, chosen by report
    ''' name. fp_SortReportName supplies that name from the session's report id, so a saved custom
    ''' report gets the sorts of the report it was saved from. Most reports map a fixed set of sort
    ''' keys to fixed column lists, adding tie-breakers such as project name, phase or a date. The
    ''' slip-based reports instead quote the caller's sort value as a column through fp_QuoteColumn.
    ''' A report name or sort key that matches no case leaves the result as an empty string.
    ''' </summary>
    Private Function fp_ActualOrderBy(ByVal selectedSort As String) As Object
        Dim SQLOrder As String = ""
        Dim ReportName As String = ""
        SQLOrder = ""
        ReportName = fp_SortReportName()
        ' Each report group checks only its own sort keys. A key from another group falls through
        ' to the empty result, so "CLIENTLAST" on "Billing Summary" returns an empty string.
        Select Case ReportName
            Case "Accounts Receivable Report", "Accounts Receivable 8 Steps", "Accounts Receivable Detail"
                Select Case selectedSort
                    Case "PROJNO"
                        SQLOrder = "PROJNO"
                    Case "PROJNAME"
                        SQLOrder = "PROJNAME"
                    Case "PROJTYPE"
                        ' Trailing columns act as tie-breakers. "PROJTYPE" groups rows by type,
                        ' then orders the projects within each type by name.
                        SQLOrder = "PROJTYPE, PROJNAME"
                    Case "PRINCLAST"
                        SQLOrder = "PRINCLAST, PRINCFIRST, PROJNAME"
                    Case "CLIENTLAST"
                        SQLOrder = "CLIENTLAST, CLIENTFIRST, PROJNAME"
                    Case "LEADER"
                        SQLOrder = "LEADER, PROJNAME"
                End Select
            Case "Billing Summary", "Project Billing Summary"
                Select Case selectedSort
                    Case "PROJNO"
                        SQLOrder = "PROJNO"
                    Case "PROJNAME"
                        SQLOrder = "PROJNAME"
                    Case "PROJTYPE"
                        SQLOrder = "PROJTYPE, PROJNAME"
                    Case "PRINCFIRST"
                        SQLOrder = "PRINCLAST, PRINCFIRST, PROJNAME"
                    Case "CONLAST"
                        SQLOrder = "CONLAST, CONFIRST, PROJNAME"
                    Case "LEADER"
                        SQLOrder = "LEADER, PROJNAME"
                End Select
            ' Only "None" and "Date" are recognized here. Both start with PROJNO so each project's
            ' rows stay together, and "Date" then orders them by invoice date within the project.
            Case "Detail Bill Report", "Payments"
                Select Case selectedSort
                    Case "None"
                        SQLOrder = "PROJNO"
                    Case "Date"
                        SQLOrder = "PROJNO, INVDATE ASC"
                End Select
            Case "Transactions"
                Select Case selectedSort
                    Case "None"
                        SQLOrder = "PROJNO"
                    Case "Date"
                        SQLOrder = "PROJNO, TRANDATE ASC"
                End Select
            ' Contact name and transaction date follow the chosen person column, so each
            ' principal's or leader's entries list by contact and then in date order.
            Case "Retainer Report"
                Select Case selectedSort
                    Case "PRINCIPAL"
                        SQLOrder = "PRINCIPAL, CONLAST, CONFIRST, TRANDATE"
                    Case "LEADER"
                        SQLOrder = "LEADER, CONLAST, CONFIRST, TRANDATE"
                End Select
            ' Every option ends with NOTEDATE DESC, so within each contact or project the newest
            ' note comes first.
            Case "Note List"
                Select Case selectedSort
                    Case "CONLAST"
                        SQLOrder = "CONLAST, CONFIRST, PROJNAME, NOTEDATE DESC "
                    Case "PROJNO"
                        SQLOrder = "PROJNO, CONLAST, CONFIRST, NOTEDATE DESC"
                    Case "PROJNAME"
                        SQLOrder = "PROJNAME, CONLAST, CONFIRST, NOTEDATE DESC"
                    Case "NOTETYPE"
                        SQLOrder = "NOTETYPE, PROJNAME, CONLAST, CONFIRST, NOTEDATE DESC"
                End Select

            ' PHASESORT comes last so that a project's phases keep their own order under whichever
            ' grouping is chosen.
            Case "Budget Hours", "Budget vs Actual", "Budgeted vs Invoiced", "Revenue Forecast"
                Select Case selectedSort
                    Case "PRINCFIRST"
                        SQLOrder = "PRINCLAST, PRINCFIRST, PROJNAME, PHASESORT"
                    Case "PROJTYPE"
                        SQLOrder = "PROJTYPE, PROJNAME, PHASESORT"
                    Case "LEADER"
                        SQLOrder = "LEADER, PROJNAME, PHASESORT"
                End Select
            ' These reports fall back to PROJNO rather than project name within each principal,
            ' type or leader.
            Case "Profitability - Accrued", "Profitability - Cash", "Profitability - Accrued With Expenses", "Profitability - Cash With Expenses"
                Select Case selectedSort
                    Case "PRINCFIRST"
                        SQLOrder = "PRINCLAST, PRINCFIRST, PROJNO"
                    Case "PROJTYPE"
                        SQLOrder = "PROJTYPE, PROJNO"
                    Case "LEADER"
                        SQLOrder = "LEADER, PROJNO"
                End Select
            ' "E_DATE" sorts only by date, newest first. Every other key also uses the date
            ' descending as its final tie-breaker.
            Case "Email List"
                Select Case selectedSort
                    Case "LNAME"
                        SQLOrder = "LNAME, FNAME, PROJNO, E_DATE DESC"
                    Case "PROJNO"
                        SQLOrder = "PROJNO, E_DATE DESC"
                    Case "PROJNAME"
                        SQLOrder = "PROJNAME, E_DATE DESC"
                    Case "E_FROM"
                        SQLOrder = "E_FROM, E_DATE DESC"
                    Case "E_DATE"
                        SQLOrder = "E_DATE DESC"
                End Select
            Case "Project List"
                Select Case selectedSort
                    Case "PROJNO"
                        SQLOrder = "PROJNO"
                    Case "PROJNAME"
                        SQLOrder = "PROJNAME"
                    Case "PROJTYPE"
                        SQLOrder = "PROJTYPE, PROJNO"
                    Case "PRINCLAST"
                        SQLOrder = "PRINCLAST, PRINCFIRST, PROJNO"
                    Case "LEADER"
                        ' In this report the LEADER key expands to separate last and first name
                        ' columns. The other groups use a single LEADER column.
                        SQLOrder = "LEADERLAST, LEADERFIRST, PROJNO"
                    Case "CONLAST"
                        SQLOrder = "CONLAST, CONFIRST, PROJNO"
                End Select
            Case "Project List with Phases & Codes"
                Select Case selectedSort
                    Case "PROJNO"
                        SQLOrder = "PROJNO, PHASEID"
                    Case "PROJNAME"
                        SQLOrder = "PROJNAME, PHASEID"
                    Case "PROJTYPE"
                        SQLOrder = "PROJTYPE, PROJNO, PHASEID"
                    ' The person keys here sort on single combined name columns, and PHASEID keeps
                    ' each project's phases together under them.
                    Case "PRINCNAME"
                        SQLOrder = "PRINCNAME, PROJNO, PHASEID"
                    Case "LEADERNAME"
                        SQLOrder = "LEADERNAME, PROJNO, PHASEID"
                    Case "CLIENTNAME"
                        SQLOrder = "CLIENTNAME, PROJNO, PHASEID"
                End Select
            Case "Submittal List"
                Select Case selectedSort
                    Case "PROJNO"
                        SQLOrder = "PROJNO, SDATE"
                    Case "PROJNAME"
                        SQLOrder = "PROJNAME, SDATE"
                    Case "LEADER"
                        SQLOrder = "LEADER, SDATE"
                    Case "RESPLAST"
                        SQLOrder = "RESPLAST, RESPFIRST, SDATE"
                    Case "CONLAST"
                        SQLOrder = "CONLAST, CONFIRST, SDATE"
                End Select
            ' These reports accept any sort value: it is quoted as an identifier instead of being
            ' matched against a list. For example, "CLIENT" yields "[CLIENT], SLIPTYPE,
            ' SERVICETYPE, SLIPDATE".
            Case "Expense Card Report", "Periodic Totals", "Slip Report", "Slip Report with Cost", "Time Card Profitability Report", "Time Card Report", "Slip Report with Notes"
                SQLOrder = fp_QuoteColumn(selectedSort) & ", SLIPTYPE, SERVICETYPE, SLIPDATE"
            Case "Project Slip Report"
                ' PROJNAME stays first, so slips group by project before the chosen column, slip
                ' type, service type and date.
                SQLOrder = "PROJNAME, " & fp_QuoteColumn(selectedSort) & ", SLIPTYPE, SERVICETYPE, SLIPDATE"
            ' TABNO is the last tie-breaker for contacts whose names and company match.
            Case "Contact List"
                Select Case selectedSort
                    Case "COMPANY"
                        SQLOrder = "Company, CONLAST, CONFIRST, TABNO"
                    Case "CONNAME"
                        SQLOrder = "CONLAST, CONFIRST, COMPANY, TABNO"
                    Case "CONCITY"
                        SQLOrder = "CONCITY, CONLAST, CONFIRST, Company, TABNO"
                    Case "CONSTATE"
                        SQLOrder = "CONSTATE, CONLAST, CONFIRST, COMPANY, TABNO"
                    Case "CONZIP"
                        SQLOrder = "CONZIP,  CONLAST, CONFIRST, COMPANY,  TABNO"
                End Select

            Case "Address Book"
                Select Case selectedSort
                    Case "COMPANY"
                        SQLOrder = "Company, CONLAST, CONFIRST, TABNO"
                    Case "CONFIRST"
                        SQLOrder = "CONFIRST, CONLAST, COMPANY, TABNO"
                    Case "CONLAST"
                        SQLOrder = "CONLAST, CONFIRST, COMPANY, TABNO"
                End Select
            ' The label formats break ties on ADDRNO instead of TABNO.
            Case "Avery 5160", "Avery 5161", "Avery 5162", "Avery 5164", "Avery 5960"
                Select Case selectedSort
                    Case "COMPANY"
                        SQLOrder = "Company, CONLAST, CONFIRST, ADDRNO"
                    Case "CONNAME"
                        SQLOrder = "CONLAST, CONFIRST, COMPANY, ADDRNO"
                    Case "CONCITY"
                        SQLOrder = "CONCITY, CONLAST, CONFIRST, Company, ADDRNO"
                    Case "CONSTATE"
                        SQLOrder = "CONSTATE, CONLAST, CONFIRST, COMPANY, ADDRNO"
                    Case "CONLAST"
                        SQLOrder = "CONZIP,  CONLAST, CONFIRST, COMPANY,  ADDRNO"
                End Select
            Case "Document Thumbnails (3 column)", "Document Thumbnails (2 column)", "Document Thumbnails (1 column)", "Document List"
                Select Case selectedSort
                    Case "PROJNO"
                        SQLOrder = "PROJNO, DOCDATE DESC"
                    Case "PROJNAME"
                        SQLOrder = "PROJNAME, DOCDATE DESC"
                    Case "CONLAST"
                        SQLOrder = "CONLAST, CONFIRST, DOCDATE DESC"
                End Select
            ' The "CONLAST" key sorts on LNAME and FNAME, the name columns this report's data
            ' uses. Invoice number settles entries that share a date.
            Case "Contact Transactions List"
                Select Case selectedSort
                    Case "CONLAST"
                        SQLOrder = "LNAME, FNAME, PROJNO,TRANDATE, INVNO"
                    Case "PROJNO"
                        SQLOrder = "PROJNO, TRANDATE, INVNO"
                    Case "PROJNAME"
                        SQLOrder = "PROJNAME, TRANDATE, INVNO"
                End Select
            Case "Contact Bills List"
                Select Case selectedSort
                    Case "CONLAST"
                        SQLOrder = "LNAME, FNAME, INVDATE"
                    Case "PROJNO"
                        SQLOrder = "PROJNO, INVDATE"
                    Case "PROJNAME"
                        SQLOrder = "PROJNAME ,INVDATE"
                End Select
        End Select
        ' Returns an empty string when no report or sort case matched.
        Return SQLOrder
    End Function

    ''' <summary>
    ''' The name the sorts are listed under: a saved custom report (IsCustom 3) sorts as the report
    ''' it was saved from, whose sorts fp_SelectSort offers it.
    ''' </summary>
    Private Function fp_SortReportName() As String
        Dim lData As New SQLNative
        ' Guid.Parse throws if the session value is not a valid GUID. Calling ToString on a
        ' missing session entry throws before any query runs.
        lData.AddParameter("@report_id", SqlDbType.UniqueIdentifier, Guid.Parse(Session("Reports_report_id").ToString()))
        ' The IsCustom = 3 filter limits the lookup to saved custom reports. Any other report
        ' returns no row.
        Dim lParentID As Object = lData.ExecuteScalar("SELECT parent_id FROM report WHERE report_id = @report_id AND IsCustom = 3")
        ' Checking both Nothing and DBNull covers a missing row and a custom report whose
        ' parent_id is NULL. In either case the report's own name is used.
        If lParentID IsNot Nothing AndAlso Not IsDBNull(lParentID) Then Return report.GetReportName(lParentID.ToString())
        Return report.GetReportName(Session("Reports_report_id").ToString())
    End Function

    ''' <summary>
    ''' Wraps the sort value in SqlCommandBuilder's bracket quoting and doubles any closing bracket
    ''' inside it, so "a]b" becomes "[a]]b]". Nothing is treated as empty text so that Trim does not
    ''' throw. The builder is used only for quoting and is disposed right after.
    ''' </summary>
    Private Shared Function fp_QuoteColumn(ByVal columnName As String) As String
        Using builder As New SqlCommandBuilder()
            Return builder.QuoteIdentifier(If(columnName, "").Trim())
        End Using
    End Function

End Class
