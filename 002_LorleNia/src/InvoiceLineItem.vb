' Holds one invoice line item's column values, mostly as nullable fields, together with a BoState
' that decides what saving does. gf_Save opens its own connection and inserts the item through
' InvoiceLineItemDAL only when the state is New; for any other state it writes nothing and returns
' 0.
Imports System.Data.SqlClient

Public Class InvoiceLineItem


    Public Property invoice_lineitem_id() As System.Guid
    Public Property project_id() As System.Nullable(Of System.Guid)
    Public Property invoice_id() As System.Nullable(Of System.Guid)
    Public Property ol_client_id() As System.Nullable(Of Integer)
    Public Property project_phase_id() As System.Nullable(Of System.Guid)
    Public Property project_jobcode_id() As System.Nullable(Of System.Guid)
    Public Property flag_cap() As System.Nullable(Of Integer)
    Public Property amount() As System.Nullable(Of Double)
    Public Property qblinkid() As String
    Public Property modify_date() As System.Nullable(Of Date)
    Public Property State() As BoState
    Public Property clc_budget_percent() As System.Nullable(Of Double)
    Public Property clc_budget_fees_fixed() As System.Nullable(Of Double)
    Public Property clc_actual_percent() As System.Nullable(Of Double)
    Public Property clc_invoiced_percent() As System.Nullable(Of Double)
    Public Property clc_invoiced_fees_fixed() As System.Nullable(Of Double)
    Public Property invoice_bill_percent() As System.Nullable(Of Double)
    Public Property invoice_bill_fees() As System.Nullable(Of Double)
    Public Property clc_invoiced_fees_remaining() As System.Nullable(Of Double)
    Public Property node_expanded_for_billing() As System.Nullable(Of Integer)
    Public Property flag_show_on_invoice() As System.Nullable(Of Integer)


    ''' <summary>
    ''' A parameterless instance starts as New, so its first gf_Save inserts it.
    ''' </summary>
    Public Sub New()
        Me.State = BoState.New
    End Sub

    Public Sub New(ByVal state As BoState)
        Me.State = state
    End Sub


    ''' <summary>
    ''' Returns the DAL's result for a new item; any SQL or other exception passes to the caller.
    ''' </summary>
    Public Function gf_Save() As Integer

        Try

            ' The Using block closes the connection on both the return and the throw paths; the
            ' insert is given Nothing as its transaction.
            Using cn As New SqlClient.SqlConnection(New SQLNative().ConnectionString)

                If cn.State <> ConnectionState.Open Then cn.Open()

                If Me.State = BoState.New Then

                    Return InvoiceLineItemDAL.gf_CreateNewInvoiceLineItem(Me, cn, Nothing)

                Else

                    ' State is left unchanged after an insert, so calling gf_Save again on the
                    ' same object takes the New branch again.
                    Return 0

                End If
            End Using

        Catch Sex As SqlException

            Throw Sex

        Catch ex As Exception

            Throw ex

        End Try

    End Function




End Class
