using System.Linq;
using System.Configuration;

namespace FenteVio.Functions
{
    public class GlobalVariables
    {
        public static string DefaultConnectionName = "defCon";
        /// <summary>
        /// Text is appended directly, so the configured string must end with a semicolon. A missing
        /// entry makes the first use of this class throw.
        /// </summary>
        public static string connString = string.Concat(ConfigurationManager.ConnectionStrings[DefaultConnectionName].ConnectionString ,"User Id=sa;Password=<password>");
     }
}
