/*
 * Integration test that seeds Service and Fee rows with raw SQL, reads them back through
 * DataModel.LoadData and deletes them again in a finally block. Execute opens a fresh connection
 * for each statement. It binds the same @cat and @fee values every time, so the seeding and
 * cleanup statements all work on the same test keys.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using FenteVio.Functions;
using FenteVio.Model;
using Xunit;

namespace FenteVio.Tests
{
    // DataModel's stored-procedure calls through stubs/SqlServer (start it with stubs/start.sh).
    // The test works on rows of its own: service category 9301 and fee "FenteVio test fee".
    public class DataModelTests
    {
        private static void Execute(string sql)
        {
            using (var conn = new SqlConnection(GlobalVariables.connString))
            using (var cmd = new SqlCommand(sql, conn))
            {
                cmd.Parameters.AddWithValue("@cat", 9301);
                cmd.Parameters.AddWithValue("@fee", "FenteVio test fee");
                conn.Open();
                cmd.ExecuteNonQuery();
            }
        }

        [Fact]
        public void LoadDataRunsTheServiceAndFeeProcedures()
        {
            // Clearing first removes leftovers from an earlier run that stopped before reaching
            // its finally block.
            Execute("DELETE FROM Service WHERE ServiceCategoryId = @cat");
            Execute("DELETE FROM Fee WHERE FeeName = @fee");
            // The third row goes into category 9302 (@cat + 1), so the next assertion shows that
            // only category 9301 comes back.
            Execute("INSERT INTO Service (ServiceCategoryId, ServiceName, Amount, isActive) VALUES (@cat, 'Load 50', 50.00, 1), (@cat, 'Old', 5.25, 0), (@cat + 1, 'Other', 1, 1)");
            Execute("INSERT INTO Fee (FeeName, Amount, isActive) VALUES (@fee, 2.50, 1)");
            try
            {
                var model = new DataModel();
                DataTable services = model.LoadData("Services", 9301);
                // Both 9301 rows are expected in insertion order, including the inactive 'Old'
                // row.
                Assert.Equal(new[] { "Load 50", "Old" }, services.Rows.Cast<DataRow>().Select(r => (string)r["ServiceName"]));
                Assert.Equal(5.25m, Convert.ToDecimal(services.Rows[1]["Amount"]));
                Assert.False(Convert.ToBoolean(services.Rows[1]["isActive"]));

                DataRow fee = model.LoadData("Fee").Rows.Cast<DataRow>().Single(r => (string)r["FeeName"] == "FenteVio test fee");
                Assert.Equal(2.50m, Convert.ToDecimal(fee["Amount"]));

                // An unrecognised name yields null rather than an exception, while an unknown
                // procedure name surfaces as SqlException.
                Assert.Null(model.LoadData("Unknown", 9301));
                Assert.Throws<SqlException>(() => model.LoadData("SYS_No_Such_Get", new string[] { null }, new SqlDbType[1], new object[1]));
            }
            finally
            {
                // Cleanup also covers @cat + 1, so the 9302 row seeded above is removed too.
                Execute("DELETE FROM Service WHERE ServiceCategoryId IN (@cat, @cat + 1)");
                Execute("DELETE FROM Fee WHERE FeeName = @fee");
            }
        }
    }
}
