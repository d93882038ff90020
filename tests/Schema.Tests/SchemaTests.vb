''' <summary>The schema and master rows a new database is made from, and the stored procedure the
''' invoice and payment deletes call.</summary>
Public Class SchemaTests
    Implements IClassFixture(Of SchemaFixture)

    ''' <summary>
    ''' IClassFixture gives one SchemaFixture, and so one database, to all tests of this class.
    ''' </summary>
    Private ReadOnly S As SchemaFixture

    Public Sub New(ByVal fixture As SchemaFixture)
        S = fixture
    End Sub

    Private Shared Sub Execute(ByVal cn As SqlConnection, ByVal sql As String, ParamArray values() As Object)
        Using cmd As New SqlCommand(sql, cn)
            For i As Integer = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, values(i))
            Next
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    <Fact>
    Public Sub NewDatabase_HasTheTablesAndAnAdminUserAllowedEveryPrivilege()
        ' On failure, the message shows what gf_CreateTables reported.
        Assert.True(S.CreateTablesResult, S.CreateTablesMessage)
        Dim privileges As Integer = CInt(S.Scalar("SELECT COUNT(*) FROM security_privilege"))
        Assert.True(privileges > 0)
        ' Security.fsGetSecuritySQL's join, for the Admin user the setup finds in place.
        Assert.Equal(privileges, CInt(S.Scalar("SELECT COUNT(*) FROM user_security_privilege USP INNER JOIN security_privilege SP ON USP.security_privilege_id = SP.security_privilege_id INNER JOIN security_privilege_category SPC ON SP.security_privilege_category_id = SPC.security_privilege_category_id INNER JOIN user_table U ON USP.user_id = U.user_id WHERE U.user_logon = 'Admin' AND USP.is_allowed = 1")))
    End Sub

    <Fact>
    Public Sub RecalInvPreviousBalance_CountsEarlierInvoicesLessThePaymentsShownOnThem()
        Dim project As Guid = Guid.NewGuid()
        Dim inv1 As Guid = Guid.NewGuid(), inv2 As Guid = Guid.NewGuid(), inv3 As Guid = Guid.NewGuid()
        Using cn As New SqlConnection(S.ConnectionString)
            cn.Open()
            ' previous_balance starts at 12345 so the asserts prove the procedure overwrote it.
            ' create_date equals invoice_date.
            Const Inv As String = "INSERT INTO invoice (invoice_id, project_id, invoice_amount, invoice_date, create_date, previous_balance) VALUES (@p0, @p1, @p2, @p3, @p3, 12345)"
            Execute(cn, Inv, inv1, project, 1000, New Date(2024, 1, 10))
            Execute(cn, Inv, inv2, project, 500, New Date(2024, 2, 10))
            Execute(cn, Inv, inv3, project, 200, New Date(2024, 3, 10))
            Const Item As String = "INSERT INTO transaction_items (transaction_item_id, project_id, amount, trans_type, invoice_id_on, flag_retainer_payment_to) VALUES (NEWID(), @p0, @p1, @p2, @p3, @p4)"
            ' Only payments that are not retainer payments reduce the balance of later invoices.
            ' The refund and the retainer payment on inv2 do not count.
            Execute(cn, Item, project, 600, "Payment", inv1, 0)
            Execute(cn, Item, project, 50, "Refund", inv2, 0)
            Execute(cn, Item, project, 70, "Payment", inv2, 1)
            Execute(cn, Item, project, 30, "Payment", inv3, 0)

            ' As Invoice.deleteAnyInvoice and Transaction call it: by name, in a transaction.
            Using tr As SqlTransaction = cn.BeginTransaction()
                ' The command must be given tr, because the connection has an open transaction.
                Using cmd As New SqlCommand("Recal_Inv_Previous_Balance", cn, tr)
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.Parameters.Add(New SqlParameter("@in_proj", SqlDbType.UniqueIdentifier)).Value = project
                    cmd.ExecuteNonQuery()
                End Using
                tr.Commit()
            End Using
        End Using

        ' inv1 has no earlier invoice, so 0. inv2: 1000 less the 600 payment on inv1 is 400. inv3:
        ' 1000 + 500 − 600 is 900, and the 50 refund and 70 retainer payment on inv2 are not
        ' subtracted.
        Assert.Equal(0.0, CDbl(S.Scalar($"SELECT previous_balance FROM invoice WHERE invoice_id = '{inv1}'")))
        Assert.Equal(400.0, CDbl(S.Scalar($"SELECT previous_balance FROM invoice WHERE invoice_id = '{inv2}'")))
        Assert.Equal(900.0, CDbl(S.Scalar($"SELECT previous_balance FROM invoice WHERE invoice_id = '{inv3}'")))
    End Sub
End Class
