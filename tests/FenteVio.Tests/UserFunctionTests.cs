/*
 * Exercises UserFunction's grid filling, per-row arithmetic totals and numeric and
 * connection-string helpers, plus control placement through NETOC2.USERCONTROLFP and
 * UserFunction.RemoveControl, on real WinForms controls with no database. Each test builds its own
 * controls, mostly through Grid, so tests share no state. The totals test pins the thread culture
 * to invariant and restores it in finally, because the expected strings depend on number
 * formatting.
 */
using System;
using System.Data;
using System.Globalization;
using System.Threading;
using System.Windows.Forms;
using FenteVio.Framework;
using FenteVio.Functions;
using Xunit;

namespace FenteVio.Tests
{
    // FenteVio's grid, total, control and small helper jobs (no database). Grids run under Xvfb.
    public class UserFunctionTests
    {
        /// <summary>
        /// Each column's name doubles as its header text. The grid keeps its default trailing
        /// new-row placeholder, which later assertions must allow for.
        /// </summary>
        private static DataGridView Grid(params string[] columnNames)
        {
            var dg = new DataGridView();
            foreach (string name in columnNames) dg.Columns.Add(name, name);
            return dg;
        }

        [Fact]
        public void FillDatagridMatchesColumnsLessOmmitCharsAndHidesInactiveRows()
        {
            var data = new DataTable();
            data.Columns.Add("ServiceName", typeof(string));
            data.Columns.Add("Amount", typeof(decimal));
            data.Columns.Add("isActive", typeof(bool));
            data.Rows.Add("Load", 50m, true);
            data.Rows.Add(DBNull.Value, 20m, false);
            var dg = Grid("colServiceName", "colAmount", "colisActive", "colOther");
            var uf = new UserFunction();

            // The 3 matches the length of the "col" prefix: dropping three leading characters
            // turns "colServiceName" into "ServiceName", which matches a table column, while
            // "colOther" matches none and stays null.
            uf.FillDatagrid(dg, 3, data);
            Assert.Equal("Load", dg.Rows[0].Cells["colServiceName"].Value);
            Assert.Equal(50m, dg.Rows[0].Cells["colAmount"].Value);
            Assert.Equal("", dg.Rows[1].Cells["colServiceName"].Value); // DBNull is stored as text
            Assert.Null(dg.Rows[0].Cells["colOther"].Value);
            Assert.True(dg.Rows[0].Visible);
            Assert.False(dg.Rows[1].Visible);

            // The optional last argument 1 is the case that keeps rows visible even when isActive
            // is false.
            uf.FillDatagrid(dg, 3, data, 1); // refills from scratch and keeps inactive rows visible
            // Subtracts the placeholder new row when AllowUserToAddRows is on, so a refill that
            // appended instead of clearing would show 4 here.
            Assert.Equal(2, dg.Rows.Count - (dg.AllowUserToAddRows ? 1 : 0));
            Assert.True(dg.Rows[1].Visible);
        }

        [Fact]
        public void ComputeTotalWritesN2TotalsAndTheRunningGrandTotal()
        {
            // N2 formatting and decimal.Parse both follow the current culture; invariant gives
            // "1,250.00" with a comma group separator and a dot decimal separator.
            CultureInfo saved = Thread.CurrentThread.CurrentCulture;
            Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture;
            try
            {
                var uf = new UserFunction();
                var label = new Label();
                foreach (var c in new[] { Tuple.Create("+", "1,250.00", "12.50"), Tuple.Create("-", "1,230.00", "7.50"),
                                          Tuple.Create("*", "12,400.00", "25.00"), Tuple.Create("/", "124.00", "4.00") })
                {
                    var dg = Grid("colId", "colA", "colB", "colTotal");
                    dg.Rows.Add(1, "1240", "10", null);
                    dg.Rows.Add(2, "10", "2.5", null);
                    dg.Rows.Add(null, "7", "7", "3"); // no identifier: kept as is, still counted
                    // Columns 1 and 2 are the operands, 3 receives the total and 0 holds the
                    // identifier. For "+", 1240+10 gives "1,250.00" and 10+2.5 gives "12.50", so
                    // the label shows 1250+12.5+3 = "1,265.50".
                    uf.ComputeTotal(dg, 1, 2, 3, 0, c.Item1, label);
                    Assert.Equal(c.Item2, dg.Rows[0].Cells[3].Value);
                    Assert.Equal(c.Item3, dg.Rows[1].Cells[3].Value);
                    Assert.Equal("3", dg.Rows[2].Cells[3].Value);
                    decimal expected = decimal.Parse(c.Item2) + decimal.Parse(c.Item3) + 3;
                    // The same label is reused on every pass, so each call must overwrite its text
                    // rather than add to it.
                    Assert.Equal(expected.ToString("N2"), label.Text);
                }

                // A value that does not parse, and the empty new row, are left out; the rows after them go on.
                var bad = Grid("colId", "colA", "colB", "colTotal");
                bad.Rows.Add(1, "2", "3", null);
                bad.Rows.Add(2, "x", "3", null);
                bad.Rows.Add(3, "4", "1", null);
                uf.ComputeTotal(bad, 1, 2, 3, 0, "+", label);
                // 2+3 = 5; the unparsable "x" row keeps a null total, and the label sums only 5+5
                // = "10.00".
                Assert.Equal("5.00", bad.Rows[0].Cells[3].Value);
                Assert.Null(bad.Rows[1].Cells[3].Value);
                Assert.Equal("5.00", bad.Rows[2].Cells[3].Value);
                Assert.Equal("10.00", label.Text);
            }
            finally { Thread.CurrentThread.CurrentCulture = saved; }
        }

        [Fact]
        public void AddUserControlDocksAndRemoveControlRemovesByName()
        {
            var panel = new Panel();
            var first = new UserControl { Name = "first" };
            var second = new UserControl { Name = "second" };
            NETOC2.USERCONTROLFP.AddUserControl(first, panel, true);
            NETOC2.USERCONTROLFP.AddUserControl(second, panel, true, DockStyle.Top);
            Assert.Equal(DockStyle.Fill, first.Dock);
            Assert.Equal(DockStyle.Top, second.Dock);
            // Child index 0 is the front of the z-order.
            Assert.Equal(0, panel.Controls.GetChildIndex(second)); // brought to front

            // Passing false takes an already added control back out of the panel.
            NETOC2.USERCONTROLFP.AddUserControl(first, panel, false);
            Assert.False(panel.Controls.Contains(first));

            // Adds a second control with a duplicate name, to show that removal stops after the
            // first match.
            panel.Controls.Add(new UserControl { Name = "second" });
            new UserFunction().RemoveControl("second", panel); // only the first match goes
            Assert.False(panel.Controls.Contains(second));
            Assert.Single(panel.Controls.Find("second", false));
        }

        [Fact]
        public void IsNumericAndMissingConnectionString()
        {
            Assert.True(UserFunction.isNumeric("-12.5"));
            Assert.False(UserFunction.isNumeric("12a"));
            Assert.False(UserFunction.isNumeric(""));
            Assert.False(UserFunction.isNumeric(null));
            // An unknown name surfaces as a NullReferenceException rather than a null return.
            Assert.Throws<NullReferenceException>(() => UserFunction.GetConnectionString("noSuchName"));
        }
    }
}
