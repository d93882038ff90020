/*
 * Runs two join queries against the SQL Server instance that the shared SqlStandIn fixture starts,
 * and checks the rows they produce. Each test first calls Run, which creates a database named
 * after the fixture's port, switches to it and executes the setup statements in order on one
 * connection. The assertions then read values back through SqlStandIn.Scalar, which opens a new
 * connection with that database as its initial catalog. The first test covers an UPDATE ... FROM
 * whose target table also appears in the join under an alias. The second covers a task filter that
 * joins ids converted to CHAR(40) with uniqueidentifier columns.
 */
using System;
using System.Data.SqlClient;
using Xunit;

namespace CSharpParts.Tests
{
    /// <summary>Joins the program sends as SQL Server runs them, against the stand-in (stubs/sqlserver).</summary>
    public class SqlServerJoinTests : IClassFixture<SqlStandIn>
    {
        /// <summary>
        /// xUnit creates one fixture for the class and passes it to every test's constructor, so
        /// all tests share one server process.
        /// </summary>
        private readonly SqlStandIn sql;

        public SqlServerJoinTests(SqlStandIn sql)
        {
            this.sql = sql;
        }

        /// <summary>
        /// CREATE DATABASE fails if the name already exists, so each caller passes a name unique to
        /// the test. The USE has to come before the statements so that their tables are created in
        /// the new database.
        /// </summary>
        private void Run(string db, params string[] statements)
        {
            using (var cn = new SqlConnection("Data Source=" + sql.Server + ";User ID=sa;Password=pw"))
            {
                cn.Open();
                new SqlCommand("CREATE DATABASE " + db, cn).ExecuteNonQuery();
                new SqlCommand("USE " + db, cn).ExecuteNonQuery();
                foreach (var s in statements) new SqlCommand(s, cn).ExecuteNonQuery();
            }
        }

        [Fact]
        public void Duplicating_a_project_updates_only_the_copied_phase_job_codes()
        {
            // Project.Duplicate: the target table appears once in FROM, under an alias
            string db = "AODup" + sql.Port;
            // Only the client-99 row has a project_job_code_id (1111…) equal to a
            // pref_job_code_id, so the assertions expect it alone to take 2222…, while the
            // client-1 row keeps 3333…
            Run(db,
                "CREATE TABLE project_job_code (project_job_code_id uniqueidentifier, pref_job_code_id uniqueidentifier)",
                "CREATE TABLE project_phase_job_code (project_phase_job_code_id uniqueidentifier, project_job_code_id uniqueidentifier, ol_client_id int)",
                "INSERT INTO project_job_code VALUES ('22222222-2222-2222-2222-222222222222', '11111111-1111-1111-1111-111111111111')",
                "INSERT INTO project_phase_job_code VALUES (NEWID(), '11111111-1111-1111-1111-111111111111', 99)",
                "INSERT INTO project_phase_job_code VALUES (NEWID(), '33333333-3333-3333-3333-333333333333', 1)",
                "UPDATE project_phase_job_code SET project_job_code_id = project_job_code.project_job_code_id" +
                " FROM project_job_code INNER JOIN project_phase_job_code PT ON PT.project_job_code_id = project_job_code.pref_job_code_id" +
                " WHERE PT.ol_client_id = 99");

            // ExecuteScalar hands back the uniqueidentifier as a boxed Guid, and ToString gives
            // the hyphenated form compared with the literal.
            Assert.Equal("33333333-3333-3333-3333-333333333333", sql.Scalar(db, "SELECT project_job_code_id FROM project_phase_job_code WHERE ol_client_id = 1").ToString());
            Assert.Equal("22222222-2222-2222-2222-222222222222", sql.Scalar(db, "SELECT project_job_code_id FROM project_phase_job_code WHERE ol_client_id = 99").ToString());
        }

        [Fact]
        public void Tasks_filtered_by_responsible_find_the_users_tasks()
        {
            // ProjectCheckListsFilters: task ids as CONVERT(CHAR(40), ...) joined with uniqueidentifier columns
            string db = "AOResp" + sql.Port;
            Run(db,
                "CREATE TABLE project_task (project_task_id uniqueidentifier, task nvarchar(50))",
                "CREATE TABLE project_task_user (task_id uniqueidentifier, user_id uniqueidentifier)",
                "INSERT INTO project_task VALUES ('44444444-4444-4444-4444-444444444444', 'Survey')",
                "INSERT INTO project_task_user VALUES ('44444444-4444-4444-4444-444444444444', '55555555-5555-5555-5555-555555555555')");

            // Survey comes back only if TU's uniqueidentifier task_id matches the CHAR(40)
            // project_task_id of the grouped row. That row must also carry a non-null
            // responsible_id from the LEFT JOIN on project_task_user.
            Assert.Equal("Survey", sql.Scalar(db,
                "SELECT task FROM (SELECT MAX(CONVERT(CHAR(40), project_task_id)) As project_task_id, MAX(task) As task, MAX(id) As responsible_id" +
                " FROM project_task PT LEFT JOIN (SELECT CONVERT(CHAR(40), task_id) As task_id, CONVERT(CHAR(40), user_id) As ID FROM project_task_user) tbl" +
                " ON PT.project_task_id = tbl.task_id GROUP BY project_task_id) ProjectTask" +
                " INNER JOIN (SELECT task_id FROM Project_task_user WHERE user_id = '55555555-5555-5555-5555-555555555555') TU" +
                " ON TU.task_id=ProjectTask.Project_Task_id WHERE responsible_id IS NOT NULL"));
        }
    }
}
