Imports System.Data.SqlClient

Public Class InvoiceLineItem
    Public Property invoice_lineitem_id As Guid
    Public Property project_id As Nullable (Of Guid)
    Public Property invoice_id As Nullable (Of Guid)
    Public Property ol_client_id As Nullable (Of Integer)
    Public Property project_phase_id As Nullable (Of Guid)
    Public Property project_jobcode_id As Nullable (Of Guid)
    Public Property flag_cap As Nullable (Of Integer)
    Public Property amount As Nullable (Of Double)
    Public Property qblinkid As String
    Public Property modify_date As Nullable (Of DateTime)
    Public Property State() As BoState
    Public Property clc_budget_percent As Nullable (Of Double)
    Public Property clc_budget_fees_fixed As Nullable (Of Double)
    Public Property clc_actual_percent As Nullable (Of Double)
    Public Property clc_invoiced_percent As Nullable (Of Double)
    Public Property clc_invoiced_fees_fixed As Nullable (Of Double)
    Public Property invoice_bill_percent As Nullable (Of Double)
    Public Property invoice_bill_fees As Nullable (Of Double)
    Public Property clc_invoiced_fees_remaining As Nullable (Of Double)
    Public Property node_expanded_for_billing As Nullable (Of Integer)
    Public Property flag_show_on_invoice As Nullable(Of Integer)

    ''' <summary>
    ''' A new instance starts as New, so gf_Save inserts it.
    ''' </summary>
    Sub New()
        State = BoState.New
    End Sub
    ''' <summary>
    ''' Use this constructor for a loaded record so that gf_Save does not insert it again.
    ''' </summary>
    Sub New(state As BoState)
        Me.State = state
    End Sub

    ''' <summary>
    ''' Saves the Invoice Line Item into the Database
    ''' The function will take the state of the Object and Saves it.
    ''' </summary>
    ''' <returns>Integer - The value returned by the insert of a new record, otherwise 0.</returns>
    Function gf_Save() As Integer
        ' Only the New state writes anything. Any other state returns 0 without changing the
        ' database.
        Try
            'Open a Connection to the Database
            Using conn As New SqlClient.SqlConnection(New SQLNative().ConnectionString)
                ' The connection opened here is passed to the insert and is disposed when the
                ' Using block ends, even on the early Return.
                If conn.State <> ConnectionState.Open Then conn.Open()

                'Determine State of Object
                If Me.State = BoState.New Then
                    'Perform Insert
                    Return InvoiceLineItemDAL.gf_CreateNewInvoiceLineItem(Me, conn, Nothing)
                End If

                Return 0
            End Using
        Catch ex As SqlException
            Throw ex
        Catch ex As Exception
            Throw ex
        End Try
    End Function
End Class
