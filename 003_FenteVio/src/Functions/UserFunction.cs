/*
 * Helpers for WinForms forms: removing a named child control, numeric checks, per-row arithmetic
 * with a running total, connection-string lookup, and copying a DataTable into a grid.
 * ComputeTotal and FillDatagrid write straight into existing grid cells, matched by column index
 * or by name, so the grid's columns must be set up before either is called.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Windows.Forms; 
using FenteVio.Model; 
using System.Configuration;

namespace FenteVio.Functions
{
    public class UserFunction
    {
        DataModel DataModel = new DataModel();
        public UserFunction()
        {

        }
      
        /// <summary>
        /// Removes only the first direct child whose Name matches; the break leaves the loop at
        /// once, since going on would enumerate a collection that has just changed.
        /// </summary>
        public void RemoveControl(string Name, Control Parent)
        {
            foreach (Control c in Parent.Controls)
            {
                if (c.Name == Name)
                {
                    Parent.Controls.Remove(c);
                    break;
                }
            }
        }
        /// <summary>
        /// True when the text parses as a double under the current culture, e.g. "3.5" gives true
        /// and an empty string or null gives false.
        /// </summary>
        public static bool isNumeric(string s)
        {
            double d;
            return double.TryParse(s, out d);
        }
        /// <summary>
        /// Rows with a null identifier cell are not recomputed, but their total cell is still added
        /// to the grand total. A row whose values do not compute, such as a blank or non-numeric
        /// cell, the empty new row or a zero divisor, is left out, and the rows after it go on.
        /// </summary>
        public void ComputeTotal(DataGridView dg, int colValue1, int colValue2, int colTotal, int colIdentifier, string Operator, Control lblTotal = null )
        {

                decimal GrandTotal = 0;
                foreach (DataGridViewRow R in dg.Rows)
                {
                try
                {
                    if (dg.Rows[R.Index].Cells[colIdentifier].Value != null)
                    {
                        // Only these four operators recompute; any other Operator string leaves
                        // the total cell unchanged, yet that cell still counts toward the grand
                        // total.
                        switch (Operator)
                        {
                            case "+":
                                dg.Rows[R.Index].Cells[colTotal].Value = decimal.Parse(dg.Rows[R.Index].Cells[colValue1].Value.ToString()) + decimal.Parse(dg.Rows[R.Index].Cells[colValue2].Value.ToString());
                                // The result goes back as N2 text, e.g. 2 * 3.5 gives 7 and the
                                // cell holds "7.00"; the grand-total step parses that text again,
                                // group separators included.
                                dg.Rows[R.Index].Cells[colTotal].Value = decimal.Parse(dg.Rows[R.Index].Cells[colTotal].Value.ToString()).ToString("N2");
                                break;
                            case "*":
                                dg.Rows[R.Index].Cells[colTotal].Value = decimal.Parse(dg.Rows[R.Index].Cells[colValue1].Value.ToString()) * decimal.Parse(dg.Rows[R.Index].Cells[colValue2].Value.ToString());
                                dg.Rows[R.Index].Cells[colTotal].Value = decimal.Parse(dg.Rows[R.Index].Cells[colTotal].Value.ToString()).ToString("N2");
                                break;
                            case "/":
                                dg.Rows[R.Index].Cells[colTotal].Value = decimal.Parse(dg.Rows[R.Index].Cells[colValue1].Value.ToString()) / decimal.Parse(dg.Rows[R.Index].Cells[colValue2].Value.ToString());
                                dg.Rows[R.Index].Cells[colTotal].Value = decimal.Parse(dg.Rows[R.Index].Cells[colTotal].Value.ToString()).ToString("N2");
                                break;
                            case "-":
                                dg.Rows[R.Index].Cells[colTotal].Value = decimal.Parse(dg.Rows[R.Index].Cells[colValue1].Value.ToString()) - decimal.Parse(dg.Rows[R.Index].Cells[colValue2].Value.ToString());
                                dg.Rows[R.Index].Cells[colTotal].Value = decimal.Parse(dg.Rows[R.Index].Cells[colTotal].Value.ToString()).ToString("N2");
                                break;
                        }

                    }
                    GrandTotal += decimal.Parse(dg.Rows[R.Index].Cells[colTotal].Value.ToString());
                    // The label is set after each counted row, so it shows the running total so
                    // far; with no countable rows it is never touched.
                    if (lblTotal != null)
                        lblTotal.Text = GrandTotal.ToString("N2");

                }
                catch (Exception ex)
                {

                }
                }
                


         
        }
        /// <summary>
        /// For a name absent from the configuration the indexer returns null, so reading
        /// ConnectionString throws.
        /// </summary>
        public static string GetConnectionString(string name)
        {
            string connString = ConfigurationManager.ConnectionStrings[name].ConnectionString;
            return connString;
        }
        /// <summary>
        /// Replaces all grid rows with one row per DataRow; data columns with no matching grid
        /// column are ignored.
        /// </summary>
        public void FillDatagrid(DataGridView dg, int OmmitChars, DataTable resultSet, int OptionalHide = 0)
        {
            dg.Rows.Clear();
            int j = 0;
            foreach (DataRow rowResult in resultSet.Rows)
            {
                dg.Rows.Add();
                foreach (DataColumn theColumn in resultSet.Columns)
                {
                    foreach (DataGridViewColumn theColumnDG in dg.Columns)
                    {
                        string resultNewColumnName = theColumnDG.Name;
                        // The grid column name minus its first OmmitChars characters must equal
                        // the data column name, e.g. with 3, "colPrice" matches "Price"; a shorter
                        // name makes Remove throw.
                        resultNewColumnName = resultNewColumnName.Remove(0, OmmitChars);

                        if (resultNewColumnName == theColumn.ColumnName)
                        {
                            // Blank or whitespace-only values, DBNull included since its text is
                            // empty, are stored as strings; other values keep their own type.
                            if (rowResult[resultNewColumnName].ToString().Trim().Equals(""))
                                dg.Rows[j].Cells[theColumnDG.Index].Value = rowResult[resultNewColumnName].ToString();
                            else
                                dg.Rows[j].Cells[theColumnDG.Index].Value = rowResult[resultNewColumnName];

                            // With OptionalHide 0, a row whose isActive cell converts to false is
                            // still added but hidden.
                            if (OptionalHide == 0)
                            {
                                if (resultNewColumnName == "isActive")
                                {
                                    if (!Convert.ToBoolean(dg.Rows[j].Cells[theColumnDG.Index].Value))
                                    {
                                        dg.Rows[j].Visible = false;
                                     }

                                }
                            }
                            break;
                        }
                    }
                }
                    // j serves as the added row's index, which holds because the grid was cleared
                    // first.
                    j++;
            }
         }
    }
}
