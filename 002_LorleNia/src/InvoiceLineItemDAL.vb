' Writes a single invoice line item row into invoice_lineitems through a parameterized INSERT run
' under a transaction the caller supplies. The one public shared function maps the fields of the
' InvoiceLineItem to typed parameters and turns missing nullable values into database NULLs. It
' returns the affected row count. The caller chooses the connection and transaction, with the
' session's cnGlobal connection as the fallback, so commit and rollback stay with the caller.
Imports Microsoft.VisualBasic
Imports System.Web
Imports System
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
Imports System.Web.UI

''' <summary>
''' Holds only shared members, and the private constructor below leaves callers nothing to
''' instantiate, so every call goes through the class name.
''' </summary>
Public Class InvoiceLineItemDAL

    ''' <summary>
    ''' Not used by the inserts; each insert sets up its own local command so that concurrent
    ''' calls do not share one.
    ''' </summary>
    Private Shared _cmd As SqlCommand

#Region "Constructors/Destructors"
    ' this needs to be private so that to discourage creating
    ' an instance of the class
    Private Sub New()
    End Sub
#End Region

#Region "Methods"

    ''' <summary>
    ''' Inserts one line item inside the caller's transaction and returns the rows affected, 1 on
    ''' success. The command runs on _con, or on the session connection cnGlobal when _con is
    ''' Nothing, so _trn must have been begun on that same open connection or ExecuteNonQuery throws.
    ''' </summary>
    Public Shared Function gf_CreateNewInvoiceLineItem(ByVal newinvoicelineitem As InvoiceLineItem, ByVal _con As SqlConnection, ByVal _trn As SqlTransaction) As Integer

        ' A fresh local command per call shadows the shared _cmd field, so parameters added here
        ' never mix with those of another request.
        Dim _cmd As SqlCommand = New SqlCommand

        ' use the caller's connection, else the one already established in mdb
        _cmd.Connection = If(_con IsNot Nothing, _con, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))

        ' set up parameters for stored procedure
        With _cmd
            ' Parameters are bound by name, so the Add calls below need not follow this column
            ' order; @invoice_id, for instance, is added before @project_id. Every placeholder
            ' here needs a matching Add, or the statement fails with a missing parameter.
            .CommandText = "INSERT INTO invoice_lineitems (invoice_lineitem_id, project_id, invoice_id, ol_client_id, project_phase_id, project_jobcode_id, flag_cap, amount, qblinkid, modify_date, clc_budget_percent,clc_budget_fees_fixed,clc_actual_percent,clc_invoiced_percent,clc_invoiced_fees_fixed,invoice_bill_percent,invoice_bill_fees, clc_invoiced_fees_remaining,node_expanded_for_billing,flag_show_on_invoice)  VALUES (@invoice_lineitem_id, @project_id, @invoice_id, @ol_client_id, @project_phase_id, @project_jobcode_id, @flag_cap, @amount, @qblinkid, @modify_date, @clc_budget_percent, @clc_budget_fees_fixed, @clc_actual_percent, @clc_invoiced_percent, @clc_invoiced_fees_fixed, @invoice_bill_percent, @invoice_bill_fees, @clc_invoiced_fees_remaining,@node_expanded_for_billing,@flag_show_on_invoice)"
            .CommandType = CommandType.Text
            .Transaction = _trn
            .Parameters.Clear()
            ' The key is assigned as given with no HasValue check, so the caller must supply it
            ' for every new row.
            .Parameters.Add(New SqlParameter("@invoice_lineitem_id", SqlDbType.UniqueIdentifier)).Value = newinvoicelineitem.invoice_lineitem_id

            ' A Nullable with no value becomes DBNull.Value, because a parameter whose Value is
            ' Nothing counts as not supplied and the query fails. The same pattern repeats for
            ' each nullable field below.
            .Parameters.Add(New SqlParameter("@invoice_id", SqlDbType.UniqueIdentifier)).Value = If(newinvoicelineitem.invoice_id.HasValue, newinvoicelineitem.invoice_id, DBNull.Value)

            .Parameters.Add(New SqlParameter("@project_id", SqlDbType.UniqueIdentifier)).Value = If(newinvoicelineitem.project_id.HasValue, newinvoicelineitem.project_id, DBNull.Value)

            .Parameters.Add(New SqlParameter("@ol_client_id", SqlDbType.Int)).Value = If(newinvoicelineitem.ol_client_id.HasValue, newinvoicelineitem.ol_client_id, DBNull.Value)

            .Parameters.Add(New SqlParameter("@project_phase_id", SqlDbType.UniqueIdentifier)).Value = If(newinvoicelineitem.project_phase_id.HasValue, newinvoicelineitem.project_phase_id, DBNull.Value)

            .Parameters.Add(New SqlParameter("@project_jobcode_id", SqlDbType.UniqueIdentifier)).Value = If(newinvoicelineitem.project_jobcode_id.HasValue, newinvoicelineitem.project_jobcode_id, DBNull.Value)

            .Parameters.Add(New SqlParameter("@flag_cap", SqlDbType.Int)).Value = If(newinvoicelineitem.flag_cap.HasValue, newinvoicelineitem.flag_cap, DBNull.Value)

            .Parameters.Add(New SqlParameter("@amount", SqlDbType.Decimal)).Value = If(newinvoicelineitem.amount.HasValue, newinvoicelineitem.amount, DBNull.Value)

            ' Both Nothing and an empty string store NULL, so a qblinkid of "" and an unset
            ' qblinkid end up alike in the table.
            .Parameters.Add(New SqlParameter("@qblinkid", SqlDbType.VarChar)).Value = If(String.IsNullOrEmpty(newinvoicelineitem.qblinkid), DBNull.Value, newinvoicelineitem.qblinkid)

            ' modify_date is taken from the object as given rather than stamped here, so a caller
            ' that leaves it unset stores NULL.
            .Parameters.Add(New SqlParameter("@modify_date", SqlDbType.DateTime)).Value = If(newinvoicelineitem.modify_date.HasValue, newinvoicelineitem.modify_date, DBNull.Value)

            .Parameters.Add(New SqlParameter("@clc_budget_percent", SqlDbType.Decimal)).Value = If(newinvoicelineitem.clc_budget_percent.HasValue, newinvoicelineitem.clc_budget_percent, DBNull.Value)

            .Parameters.Add(New SqlParameter("@clc_budget_fees_fixed", SqlDbType.Decimal)).Value = If(newinvoicelineitem.clc_budget_fees_fixed.HasValue, newinvoicelineitem.clc_budget_fees_fixed, DBNull.Value)

            .Parameters.Add(New SqlParameter("@clc_actual_percent", SqlDbType.Decimal)).Value = If(newinvoicelineitem.clc_actual_percent.HasValue, newinvoicelineitem.clc_actual_percent, DBNull.Value)

            .Parameters.Add(New SqlParameter("@clc_invoiced_percent", SqlDbType.Decimal)).Value = If(newinvoicelineitem.clc_invoiced_percent.HasValue, newinvoicelineitem.clc_invoiced_percent, DBNull.Value)

            .Parameters.Add(New SqlParameter("@clc_invoiced_fees_fixed", SqlDbType.Decimal)).Value = If(newinvoicelineitem.clc_invoiced_fees_fixed.HasValue, newinvoicelineitem.clc_invoiced_fees_fixed, DBNull.Value)

            .Parameters.Add(New SqlParameter("@invoice_bill_percent", SqlDbType.Decimal)).Value = If(newinvoicelineitem.invoice_bill_percent.HasValue, newinvoicelineitem.invoice_bill_percent, DBNull.Value)

            .Parameters.Add(New SqlParameter("@invoice_bill_fees", SqlDbType.Decimal)).Value = If(newinvoicelineitem.invoice_bill_fees.HasValue, newinvoicelineitem.invoice_bill_fees, DBNull.Value)

            .Parameters.Add(New SqlParameter("@clc_invoiced_fees_remaining", SqlDbType.Decimal)).Value = If(newinvoicelineitem.clc_invoiced_fees_remaining.HasValue, newinvoicelineitem.clc_invoiced_fees_remaining, DBNull.Value)

            .Parameters.Add(New SqlParameter("@node_expanded_for_billing", SqlDbType.Int)).Value = If(newinvoicelineitem.node_expanded_for_billing.HasValue, newinvoicelineitem.node_expanded_for_billing, DBNull.Value)

            .Parameters.Add(New SqlParameter("@flag_show_on_invoice", SqlDbType.Int)).Value = If(newinvoicelineitem.flag_show_on_invoice.HasValue, newinvoicelineitem.flag_show_on_invoice, DBNull.Value)
        End With


        ' Returns the row count, which is 1 for the single inserted row. A failed insert raises a
        ' SqlException that propagates to the caller, which then owns the rollback of _trn.
        Return _cmd.ExecuteNonQuery()

    End Function

#End Region

End Class
