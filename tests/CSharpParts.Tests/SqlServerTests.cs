/*
 * Exercises two features that reach SQL Server, using the instance from SqlStandIn. The first
 * configures AONewDB and calls gf_CreateDatabase, expecting it to fail with the OleDb message
 * after the database and its tables exist but before any ol_client row is written. The second
 * seeds a source database whose only user lacks one allowed privilege. It then fills the
 * conversion form through ConversionTests.ClickStart and expects exactly one refusal message. The
 * "ui" collection keeps this class from running in parallel with other classes in that collection.
 */
using System;
using System.IO;
using System.Windows.Forms;
using System.Data.SqlClient;
using Xunit;

namespace CSharpParts.Tests
{
    /// <summary>The jobs that reach SQL Server, against the stand-in (stubs/sqlserver).</summary>
    [Collection("ui")]
    public class SqlServerTests : IClassFixture<SqlStandIn>
    {
        private readonly SqlStandIn sql;

        public SqlServerTests(SqlStandIn sql)
        {
            this.sql = sql;
        }

        [Fact]
        public void CreateDatabase_creates_the_database_and_tables_and_stops_at_the_OleDb_master_records()
        {
            // The port suffix keeps the database name distinct for each fixture instance.
            string target = "AONew" + sql.Port;
            // As frmTest sets it up: the schema under <startup folder>\Script\.
            var db = new AONewDB
            {
                gb_WindowsAuthentication = false,
                gs_DatabaseName = target,
                gs_ServerName = sql.Server,
                gs_UserName = "sa",
                gs_Password = "pw",
                gs_ScriptPath = AppDomain.CurrentDomain.BaseDirectory.TrimEnd('/') + "\\Script\\AO2015_CreateTables.sql",
                gs_MasterDBPath = AppDomain.CurrentDomain.BaseDirectory.TrimEnd('/') + "\\Script\\MasterDB.cdb",
                gb_FromConversion = true
            };
            // gf_CreateDatabase reports its failure text through this ref parameter.
            string message = "";

            Assert.False(db.gf_CreateDatabase(ref message));
            Assert.Equal("OleDb is not implemented.", message);
            // This query works only if the database and its ol_client table were created, and a
            // count of 0 shows that no master rows were written before the failure.
            Assert.Equal(0, Convert.ToInt32(sql.Scalar(target, "SELECT COUNT(*) FROM ol_client")));
        }

        [Fact]
        public void Convert_from_SQL_Server_refuses_a_source_without_a_user_holding_every_privilege()
        {
            // Both names carry the port, so repeated runs do not collide on CREATE DATABASE.
            string source = "AOSource" + sql.Port, target = "AOTarget" + sql.Port;
            using (var cn = new SqlConnection("Data Source=" + sql.Server + ";User ID=sa;Password=pw"))
            {
                cn.Open();
                // The user has one privilege row with is_allowed 1 and one with 0, so no user
                // holds every privilege.
                foreach (var s in new[] {
                    "CREATE DATABASE " + source,
                    "USE " + source,
                    "CREATE TABLE user_table (user_id uniqueidentifier, Status nvarchar(20), is_licensed bit, is_deleted bit)",
                    "CREATE TABLE user_security_privilege (user_id uniqueidentifier, is_allowed bit)",
                    "INSERT INTO user_table VALUES ('11111111-1111-1111-1111-111111111111', 'Active', 1, 0)",
                    "INSERT INTO user_security_privilege VALUES ('11111111-1111-1111-1111-111111111111', 1)",
                    "INSERT INTO user_security_privilege VALUES ('11111111-1111-1111-1111-111111111111', 0)" })
                    new SqlCommand(s, cn).ExecuteNonQuery();
            }

            // The lambda puts the server, login, password and database values into the named
            // controls before Start is clicked. The source values go into cmbSQLServer,
            // txtAOServer, txtEngName and txtPortNo, and the target values into txtServer,
            // txtLogin, txtPassword and txtDatabase.
            var shown = ConversionTests.ClickStart(f =>
            {
                Ui.Find<ComboBox>(f, "cmbSQLServer").Text = sql.Server;
                Ui.Find<TextBox>(f, "txtAOServer").Text = "sa";
                Ui.Find<TextBox>(f, "txtEngName").Text = "pw";
                Ui.Find<TextBox>(f, "txtPortNo").Text = source;
                Ui.Find<ComboBox>(f, "txtServer").Text = sql.Server;
                Ui.Find<TextBox>(f, "txtLogin").Text = "sa";
                Ui.Find<TextBox>(f, "txtPassword").Text = "pw";
                Ui.Find<TextBox>(f, "txtDatabase").Text = target;
            });

            // Exactly one message must have been shown, and the assertion below checks its prefix.
            Assert.Single(shown);
            Assert.StartsWith("AO Converter: AO Converter utility has detected that there is no user with all privileges.", shown[0]);
        }
    }
}
