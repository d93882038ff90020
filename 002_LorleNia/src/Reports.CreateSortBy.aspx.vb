' Turns report option strings chosen on the page into query fragments and gates some reports by
' product edition. fp_CreateSortBy maps comma-separated sort labels to column names, sometimes
' depending on the current report name from fp_SortReportName, then hands the joined list to
' fp_ActualOrderBy. fp_CreateAddressToUse turns address-type labels into an OR-joined filter.
' fp_EditionCheck looks at the selected tree node and the licensed edition to decide whether to
' block a report.
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports Jayrock.Json
Imports Jayrock.Json.Conversion
Imports Jayrock.Json.Utility
Imports CrystalDecisions
Imports CrystalDecisions.Web
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Web

Partial Public Class Reports
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Returns whatever fp_ActualOrderBy produces for the mapped column list, e.g. "Company
    ''' Name,City," becomes "COMPANY,CONCITY" before that call.
    ''' </summary>
    Private Function fp_CreateSortBy(ByVal OrderBy As String)
        Dim ActualOrderBy As String = ""
        Dim SortBy() As String
        Dim ln_RptID As String = ""

        ' The report name is fetched once because the Client, Principal and Project Leader labels
        ' map to different columns per report.
        ln_RptID = fp_SortReportName()


        ' OrderBy must end with a trailing comma, which is dropped here; an empty string makes
        ' Remove throw because the start index would be -1.
        OrderBy = OrderBy.Remove(OrderBy.Length - 1, 1)
        SortBy = Split(OrderBy, ",")

        For ActualCounter = 0 To SortBy.Count - 1

            ' Matching ignores case through ToUpper; a label with no Case is left unchanged and
            ' passed through as a column name.
            Select Case SortBy(ActualCounter).ToUpper
                Case "COMPANY NAME"
                    SortBy(ActualCounter) = "COMPANY"
                Case "CONTACT NAME"
                    SortBy(ActualCounter) = "CONNAME"
                Case "CITY"
                    SortBy(ActualCounter) = "CONCITY"
                Case "STATE"
                    SortBy(ActualCounter) = "CONSTATE"
                Case "ZIP"
                    SortBy(ActualCounter) = "CONZIP"
                Case "CLIENT"
                    ' For example, Client on "EMAIL LIST" sorts by LNAME, while any report not
                    ' listed falls back to CONLAST.
                    Select Case ln_RptID.ToUpper
                        Case "ACCOUNTS RECEIVABLE REPORT", "ACCOUNTS RECEIVABLE DETAIL", "ACCOUNTS RECEIVABLE 8 STEPS"
                            SortBy(ActualCounter) = "CLIENTLAST"
                        Case "CONTACT BILLS LIST", "CONTACT TRANSACTIONS LIST", "EMAIL LIST"
                            SortBy(ActualCounter) = "LNAME"
                        Case "PROJECT LIST WITH PHASES & CODES"
                            SortBy(ActualCounter) = "CLIENTNAME"
                        Case Else
                            SortBy(ActualCounter) = "CONLAST"
                    End Select
                Case "PROJECT NO", "NUMBER"
                    SortBy(ActualCounter) = "PROJNO"
                Case "PROJECT NAME"
                    SortBy(ActualCounter) = "PROJNAME"
                Case "NOTE TYPE"
                    SortBy(ActualCounter) = "NOTETYPE"
                Case "PROJECT TYPE"
                    SortBy(ActualCounter) = "PROJTYPE"
                Case "PRINCIPAL"
                    Dim strReportName As String = ln_RptID.ToUpper
                    Select Case strReportName
                        Case "RETAINER REPORT"
                            SortBy(ActualCounter) = "PRINCIPAL"
                        Case "PROJECT LIST WITH PHASES & CODES"
                            SortBy(ActualCounter) = "PRINCNAME"
                        Case Else
                            SortBy(ActualCounter) = "PRINCLAST"
                    End Select
                Case "PROJECT LEADER"
                    Select Case ln_RptID.ToUpper
                        Case "PROJECT LIST WITH PHASES & CODES"
                            SortBy(ActualCounter) = "LEADERNAME"
                        Case Else
                            SortBy(ActualCounter) = "LEADER"
                    End Select
                Case "ROLE"
                    SortBy(ActualCounter) = "EMPROLE"
                Case "EMPLOYEE"
                    ' One label expands to two columns here, so the joined result holds an extra
                    ' comma-separated key.
                    SortBy(ActualCounter) = "EMPLAST, EMPFIRST"
                Case "PHASE"
                    SortBy(ActualCounter) = "PHASE"
                Case "JOB CODE"
                    SortBy(ActualCounter) = "JOBCODE"
                Case "FROM"
                    SortBy(ActualCounter) = "E_FROM"
                Case "DATE RECEIVED"
                    SortBy(ActualCounter) = "E_DATE"
                Case "LEADER"
                    SortBy(ActualCounter) = "LEADERFIRST"
                Case "SERVICE TYPE"
                    SortBy(ActualCounter) = "SERVICETYPE"
                Case "RESPONSIBLE"
                    SortBy(ActualCounter) = "RESPLAST"
                Case "FIRST NAME"
                    SortBy(ActualCounter) = "CONFIRST"
                Case "LAST NAME"
                    SortBy(ActualCounter) = "CONLAST"
                Case "CONTACT"
                    SortBy(ActualCounter) = "CONLAST"
            End Select

        Next

        ' Rejoining adds a comma after every item, and the next step removes the last one.
        For ActualCounter = 0 To SortBy.Count - 1
            ActualOrderBy = ActualOrderBy & SortBy(ActualCounter) & ","
        Next
        ActualOrderBy = ActualOrderBy.Remove(ActualOrderBy.Length - 1, 1)
        Return fp_ActualOrderBy(ActualOrderBy)

    End Function


    ''' <summary>
    ''' Builds a filter such as "BILLING =1 OR MAILING =1" from "Billing,Mailing,"; the input needs
    ''' the same trailing comma as the sort list.
    ''' </summary>
    Private Function fp_CreateAddressToUse(ByVal AddressToUse As String)
        Dim RealAddressToUse As String = ""
        Dim ToSortAddressToUse() As String

        AddressToUse = AddressToUse.Remove(AddressToUse.Length - 1, 1)
        ToSortAddressToUse = AddressToUse.Split(","c)

        For ActualCounter = 0 To ToSortAddressToUse.Count - 1
            ' Unrecognised labels are kept as written and become terms of the OR clause unchanged.
            Select Case ToSortAddressToUse(ActualCounter).ToUpper
                Case "BILLING"
                    ToSortAddressToUse(ActualCounter) = "BILLING =1"
                Case "MAILING"
                    ToSortAddressToUse(ActualCounter) = "MAILING =1"
                Case "DIRECTORY"
                    ToSortAddressToUse(ActualCounter) = "DIRECTORY =1"
            End Select
        Next

        For ActualCounter = 0 To ToSortAddressToUse.Count - 1
            RealAddressToUse = RealAddressToUse & ToSortAddressToUse(ActualCounter) & " OR "
        Next

        ' Strips the final " OR ", which is exactly four characters.
        RealAddressToUse = RealAddressToUse.Remove(RealAddressToUse.Length - 4, 4)

        Return RealAddressToUse
    End Function


    ''' <summary>
    ''' Returns True when the selected report is blocked for the current edition, after registering
    ''' a script that calls js_FlavourAlert; otherwise it returns False.
    ''' </summary>
    Private Function fp_EditionCheck()

        ' Contains does a substring search on one literal list, so the node value only has to
        ' appear somewhere in it; these reports are blocked for Basic and Professional and show
        ' alert 2.
        If "00000025-0000-0000-0000-000000000000 , 00000026-0000-0000-0000-000000000000,00000027-0000-0000-0000-000000000000".Contains(tvStandardReports.SelectedNode.Value) Then
            If TimeLockRegLic.gs_ProdFlavorFullName.ToUpper = "BASIC" Or TimeLockRegLic.gs_ProdFlavorFullName.ToUpper = "PROFESSIONAL" Then
                Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "reportNotAvailable", "<script language=Javascript>  js_FlavourAlert(2); </script>")
                Return True
            End If
        ElseIf "00000112-0000-0000-0000-000000000000".Contains(tvStandardReports.SelectedNode.Value) Then
            If TimeLockRegLic.gs_ProdFlavorFullName.ToUpper = "BASIC" Then
                Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "reportNotAvailable", "<script language=Javascript>  js_FlavourAlert(1); </script>")
                Return True
            End If
        Else : Return False
        End If
        ' Reached when a listed report is allowed for the current edition.
        Return False
    End Function


End Class
