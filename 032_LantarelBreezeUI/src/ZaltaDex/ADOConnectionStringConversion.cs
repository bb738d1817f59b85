using System;
using CodeArchitects.VB6Library;
using System.Data.SqlClient;
using System.Windows.Forms;
using System.Runtime.CompilerServices;
using C7mCommonUI;
using Microsoft.VisualBasic;

namespace ZaltaDex
{
    static class ADOConnectionStringConversion
    {
        // OVERVIEW:
        // ADO uses a Provider= as the FIRST parameter.  We don't need the provider, and worse yet have to remove
        // it otherwise the .Net connection string won't validate.
        // APPLIES TO: SqlConnection, and OleDbConnection
        // OTHER ISSUES: Data Type error if DataTypeCompatibility=80 being in connection string for EXCEL only and will fail connection
        // NOTE: This Specifically applies only for C7m SQL Server 2000 connection strings, I would not assume
        // that this would work with other ADO connection strings.
        //
        /// <summary>
        /// Ex: ADOConnectionStringConversion.ConvertADOConnectionStringToDotNet("Provider=SQLOLEDB.1;Data Source=localhost;Initial Catalog=c7m01_6_test;User ID=user;Password=password")
        /// </summary>
        public static string ConvertADOConnectionStringToDotNet(string strConnection)
        {
            // Strips Provider first, then DataTypeCompatibility from that result; each call
            // removes only the first case-insensitive match, and a null input comes back null.
            return ConvertADOConnectionStringToDotNet_RemoveOneItem(ConvertADOConnectionStringToDotNet_RemoveOneItem(strConnection, "Provider"), "DataTypeCompatibility")?.Trim();
        }

        private static string ConvertADOConnectionStringToDotNet_RemoveOneItem(string strConnection, string strItemToStrip)
        {
            var functionReturnValue = string.Empty;
            bool blankValue = false;
            int I = 0;
            string strReturn = strConnection;
            I = VB6Helpers.Instr(1, strConnection, strItemToStrip, CompareMethod.Text);

            if (I != 0)
            {
                // The item is the first parameter, so nothing precedes it and only the text after
                // its semicolon is kept.
                if (I == 1)
                {
                    strReturn = string.Empty;
                    blankValue = true;
                }
                else
                {
                    strReturn = VB6Helpers.Left(strConnection, I - 1);
                }
                // Searches for the semicolon ending this item; if none follows, everything from
                // the item on is dropped, leaving the prefix (or empty).
                I = VB6Helpers.Instr((I + 1), strConnection, ";", CompareMethod.Text);
                if (I != 0)
                {
                    if (blankValue)
                    {
                        strReturn = VB6Helpers.Mid(strConnection, (I + 1));
                    }
                    else
                    {
                        // Prefix already ends with the preceding semicolon, so appending text
                        // after this item's semicolon keeps one separator.
                        strReturn = strReturn + VB6Helpers.Mid(strConnection, (I + 1));
                    }
                }
            }
            functionReturnValue = strReturn;

            return functionReturnValue;
        }
    }
}
