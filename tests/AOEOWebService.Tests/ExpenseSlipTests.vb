Imports System.Data.SqlClient

''' <summary>005's expense slips sent together, as its time-and-expense client sends them.</summary>
<Collection("AOEOService")>
Public Class ExpenseSlipTests
    Private ReadOnly _f As ServiceFixture

    Public Sub New(f As ServiceFixture)
        _f = f
    End Sub

    <Fact>
    Public Sub SaveExpenseEntryData_ASlipWithNoProject_DoesNotTakeTheSlipBefore()
        ' Two slips go in one request: the first with the seeded project, phase and job code, the
        ' second with all three as empty strings. Answers come back in slip order, so answers(1)
        ' belongs to the second slip.
        Dim first As Guid = Guid.NewGuid(), second As Guid = Guid.NewGuid()
        Dim day As New DateTime(2024, 7, 3, 10, 0, 0, DateTimeKind.Utc)
        Dim slips = {
            New Dictionary(Of String, Object) From {{"ELID", first.ToString()}, {"Project_ID", _f.ProjectID.ToString()}, {"phase_id", _f.PhaseID.ToString()}, {"job_code_id", _f.JobCodeID.ToString()},
                {"Exp_ID", _f.AccountCodeID.ToString()}, {"Quantity", 10}, {"ELDescription", "Drive to site"}, {"ELDate", day}, {"ToBeDeleted", False}},
            New Dictionary(Of String, Object) From {{"ELID", second.ToString()}, {"Project_ID", ""}, {"phase_id", ""}, {"job_code_id", ""},
                {"Exp_ID", _f.AccountCodeID.ToString()}, {"Quantity", 5}, {"ELDescription", "Office errand"}, {"ELDate", day}, {"ToBeDeleted", False}}}
        Dim answers = CType(_f.PostJson($"SaveExpenseEntryData?tokenid={_f.Token}&empid={_f.UserID}&baseurl=", slips), Object())
        Assert.StartsWith("Inserted Successfully", answers(1)("Message"))
        ' Read straight from the table: the second slip must hold NULL for project, phase and job
        ' code, not values carried over from the first slip in the same batch.
        Using cn As New SqlConnection(_f.ConnectionString), cmd As New SqlCommand("SELECT COUNT(*) FROM time_expense WHERE time_expense_id = @id AND project_id IS NULL AND phase_id IS NULL AND job_code_id IS NULL", cn)
            cmd.Parameters.AddWithValue("@id", second)
            cn.Open()
            Assert.Equal(1, CInt(cmd.ExecuteScalar()))
        End Using
    End Sub
End Class
