Imports System.Data.SqlClient

Public Class PreferenceBLL

    ''' <summary>
    ''' Recomputes every parent's budget hours for one task type in memory, then writes budget_hours
    ''' back for every row. Errors are passed to the caller; rows written before a failure stay written.
    ''' </summary>
    Public Shared Sub fp_RecalcTasks(ByVal id As String)
        Dim dtTaskHeader As New DataTable
        Dim _rows As DataRow()
        Dim iTask As pref_task
        Dim vSelect As String

        Try
            vSelect = "SELECT * from pref_task where pref_task.pref_task_type_id='" & Replace(id, "'", "''") & "'"
            dtTaskHeader = mdlData.gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), vSelect)

            'Loop through the outer-most parent phases
            _rows = dtTaskHeader.Select("parent_id IS NOT NULL")
            If _rows.Length > 0 Then
                'Loop through the Parent Phases
                For Each _row In _rows
                    Call fp_RecalcTaskParents(_row("parent_id").ToString, dtTaskHeader)
                Next
            End If


            For Each r As DataRow In dtTaskHeader.Rows
                iTask = New pref_task

                ' Non-numeric values, such as a DBNull sum, are saved as 0.
                If IsNumeric(r("budget_hours").ToString) Then
                    iTask.budget_hours = r("budget_hours")
                Else
                    iTask.budget_hours = 0
                End If

                Call iTask.Update_pref_task(r("pref_task_id"))

            Next

        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Sets a task's hours to the sum of its direct children's non-null hours, then repeats for its
    ''' parent. For example, children with 3 and 5 give 8, which then counts toward the grandparent.
    ''' This stops at an empty parent_id or an ID not found in the table.
    ''' </summary>
    Private Shared Sub fp_RecalcTaskParents(ByVal pPTId As String, ByRef _dtTask As DataTable)
        Dim _rows As DataRow()


        Try
            _rows = _dtTask.Select("pref_task_id = '" & pPTId & "'")

            If _rows.Length > 0 Then
                _dtTask.Select("pref_task_id = '" & _rows(0)("pref_task_id").ToString & "'")(0).Item("budget_hours") = _dtTask.Compute("SUM(budget_hours)", "budget_hours IS NOT NULL AND parent_id = '" & _rows(0)("pref_task_id").ToString & "'")

                If _rows(0)("parent_id").ToString <> "" Then
                    Call fp_RecalcTaskParents(_rows(0)("parent_id").ToString, _dtTask)
                End If
            End If

        Catch ex As Exception

        End Try

    End Sub
End Class
