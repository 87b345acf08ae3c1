/*
 * Runs SQL Server stored procedures and returns their result sets as DataTables. The general
 * LoadData opens a connection from GlobalVariables.connString, binds parameters from three
 * parallel arrays and loads the reader into a new table. The keyed overload maps a type string to
 * a procedure name, fills one-slot arrays and passes them to the general overload on a fresh
 * DataModel.
 */
using System;
using System.Data.SqlClient;
using System.Data;
using FenteVio.Functions;

namespace FenteVio.Model
{
    public class DataModel
    {
        private DataTable DataTableHolder = new DataTable();

        /// <summary>
        /// The arrays are read by the same index, so sType and value must be at least as long as
        /// param.
        /// </summary>
        public DataTable LoadData(String Query, String[] param, SqlDbType[] sType, object[] value)
        {
            DataTable retDT = new DataTable();
            using (SqlConnection SqlConnObj = new SqlConnection(GlobalVariables.connString))
            {
                SqlCommand SqlCmdObj = new SqlCommand();
                SqlConnObj.Open();
                SqlCmdObj.Connection = SqlConnObj;
                SqlCmdObj.CommandType = CommandType.StoredProcedure;
                SqlCmdObj.CommandText = Query;

                for (int x = 0; x < param.Length; x++)
                {
                    // A null name skips that slot, so a caller can pass a fixed-size array that
                    // binds nothing.
                    if (param[x] != null)
                        SqlCmdObj.Parameters.Add(param[x], sType[x]).Value = value[x];
                }
                SqlDataReader dReader = SqlCmdObj.ExecuteReader();

                // Load reads every row before the using block disposes the connection.
                retDT.Load(dReader);
            }
            return retDT;

        }

        /// <summary>
        /// Any type other than "Services" or "Fee" returns null, and Id is used only by "Services".
        /// </summary>
        public DataTable LoadData(String Type, Int64 Id = 0)
        {
            DataModel dataMod = new DataModel();
            String[] Param = new String[1];
            SqlDbType[] SType = new SqlDbType[1];
            Object[] SValue = new Object[1];
            switch (Type)
            {

                case "Services":
                    DataTable retDataTableG = new DataTable();
                    Param[0] = "@ServiceCategoryId";
                    SType[0] = SqlDbType.Int;
                    SValue[0] = Id;
                    retDataTableG = dataMod.LoadData("SYS_Service_Get", Param, SType, SValue);
                    return retDataTableG;
                case "Fee":
                    DataTable retDataTableFee = new DataTable();
                    // A null name means the Fee procedure is called with no parameters.
                    Param[0] = null;
                    retDataTableFee = dataMod.LoadData("SYS_Fee_Get", Param, SType, SValue);
                    return retDataTableFee;

            }
            return null;
        }
    }
}
