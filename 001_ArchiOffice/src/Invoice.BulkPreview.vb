' Saves a user's selected invoice numbers as a comma-joined setting under a numbered per-user key,
' then opens a report window whose URL carries only that key. The setting is written before the
' popup script is registered.
Imports System.Data.SqlClient
Imports System.Web

Partial Public Class Invoice
#Region "Enums"
    Enum Action
        Deleted = 0
        Finalized = 1
    End Enum
#End Region
#Region "Functions"

#Region "Invoicing Functions"
    ''' <summary>
    ''' Returns False, writing nothing and opening no window, when the array is empty.
    ''' </summary>
    Public Shared Function gf_BulkPreviewInvoice(ByVal pInvNo As String()) As Boolean
        Dim lpage As System.Web.UI.Page = System.Web.HttpContext.Current.Handler
        If pInvNo.Length > 0 Then
            ' Takes this user's existing key whose ParamValue sorts highest as text; quotes in the
            ' user id are doubled for the SQL literal.
            Dim lKey As String = "SELECT TOP 1 ParamName FROM AOSTable WHERE ParamName LIKE 'INV_NUMS_" & Replace(CStr(HttpContext.Current.Session("gs_UserID")), "'", "''") & "_%' ORDER BY CAST(ParamValue AS NVARCHAR(MAX)) DESC"
            lKey = mdlData.gf_ExecuteQueryScalar(lKey, HttpContext.Current.Session("cnGlobal"))
            If lKey = String.Empty Then
                lKey = 1
            Else
                ' Only the last character counts: 'INV_NUMS_u_3' gives 4, while a key ending '_12'
                ' gives 3.
                lKey = lKey.Substring(lKey.Length - 1)
                If IsNumeric(lKey) Then
                    lKey = Val(lKey) + 1
                Else
                    lKey = 1
                End If
            End If


            lKey = "INV_NUMS_" & HttpContext.Current.Session("gs_UserID") & "_" & lKey

            mdlGlobalFunctions.gf_WriteSettings("", lKey, mdlGlobalFunctions.gf_CleanString(String.Join(",", pInvNo)))

            lpage.ClientScript.RegisterClientScriptBlock(lpage.GetType(), "MyWin", "<script language=Javascript>window.open('../Main/ReportCenter.aspx?LoadApp=BULKINVOICE" & "&InvoiceNos=" & lKey & "','_Blank','status=0,top=20,left=70,toolbar=0,height=800,scrollbars=1,resizable=1, width=900');</script>")
            Return True
        Else
            Return False
        End If
    End Function
#End Region
#End Region
End Class
