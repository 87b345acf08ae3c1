/*
 * Holds process-wide static state: the machine name, the current user's number, PIN and flags, and
 * a POS percentage, visible to any code using Systools.
 */
using System;

namespace FenteVio
{
    public class Systools
    {
        public Systools()
        {

        }

        public static String DeviceName = System.Environment.MachineName;
        /// <summary>
        /// These start empty or false until some caller assigns them.
        /// </summary>
        public static String UserNo = "";
        public static String UserPin = "";
        public static Boolean UserTrue = false;
        public static Boolean isAllowBal = false;
        public static Boolean CashOutStatus = false;
        public static int POSPercentage = 0;

        /* Switch to maintenance Mode */
        public static Boolean isMaintenance = false;
       
    }
}
