using System.Linq;
using System.Configuration;

namespace FenteVio.Functions
{
    public class GlobalVariables
    {
        public static string DefaultConnectionName = "defCon";
        /// <summary>
        /// The configured string is used as is, so it must carry its own credentials. A missing
        /// entry makes the first use of this class throw.
        /// </summary>
        public static string connString = ConfigurationManager.ConnectionStrings[DefaultConnectionName].ConnectionString;
     }
}
