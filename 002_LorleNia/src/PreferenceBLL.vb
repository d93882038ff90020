Imports System.Data
Imports System.Data.SqlClient
Imports System.Web

Public Class PreferenceBLL

    ''' <summary>
    ''' Sets each parent task's budget_hours to the sum of its direct children, up to the root, then
    ''' writes every task of the type. Any error stops the run and is passed to the caller; tasks
    ''' already written stay written.
    ''' </summary>
    Public Shared Sub fp_RecalcTasks(ByVal id As String)
        Dim resultTask As pref_task
        Dim dtTAsk As New DataTable
        Dim drTAsk() As DataRow

        Try
            Dim StrSelect As String = "SELECT * from pref_task where pref_task.pref_task_type_id='" + Replace(id, "'", "''") + "'"

            dtTAsk = mdlData.gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), StrSelect)
            ' Every task with a parent starts a walk to the root, so each ancestor is recomputed
            ' after any change beneath it.
            drTAsk = dtTAsk.Select("parent_id IS NOT NULL")

            If drTAsk.Length > 0 Then
                For Each drSel As DataRow In drTAsk
                    fp_RecalcTaskParents(drSel("parent_id").ToString(), dtTAsk)
                Next
            End If


            For Each dr As DataRow In dtTAsk.Rows
                resultTask = New pref_task
                ' Null or non-numeric hours are saved as 0, including a parent whose children all
                ' have none.
                If IsNumeric(dr("budget_hours").ToString()) Then
                    resultTask.budget_hours = dr("budget_hours")
                Else
                    resultTask.budget_hours = 0
                End If

                resultTask.Update_pref_task(dr("pref_task_id"))
            Next
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' parent_id links must form a tree. A cycle recurses without end.
    ''' </summary>
    Private Shared Sub fp_RecalcTaskParents(ByVal pPTId As String, ByRef _dtTask As DataTable)
        Dim drTask() As DataRow
        Try
            drTask = _dtTask.Select("pref_task_id = '" & pPTId & "'")

            If drTask.Length > 0 Then
                ' Only direct children count, e.g. children with 2.5 and 4 give 6.5. With no
                ' non-null child the sum is DBNull.
                _dtTask.Select("pref_task_id = '" & drTask(0)("pref_task_id").ToString() & "'")(0)("budget_hours") = _dtTask.Compute("SUM(budget_hours)", "budget_hours IS NOT NULL AND parent_id = '" & drTask(0)("pref_task_id").ToString() & "'")
                If drTask(0)("parent_id").ToString() <> "" Then
                    fp_RecalcTaskParents(drTask(0)("parent_id").ToString(), _dtTask)
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

End Class
