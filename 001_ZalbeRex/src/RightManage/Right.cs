/*
 * Marks a user as logged in by creating a SQL Server global temporary table named from the user
 * name's hash, and logs the user out by dropping that table; errors go to
 * ExceptionFinction.HandleOtherExption.
 */
using System;
using VbLibrary.DataLayer;
using System.Data;
using ZalbeRex.Function;

namespace ZalbeRex.RightManage
{
    public class Right
    {
        public static bool ffUserLoginIn(string user)
        {
            try
            {

                // The uint cast keeps the suffix free of a minus sign. SELECT INTO fails when the
                // table already exists, so a second login under the same hash goes to the catch
                // and returns false.
                string sSql = "SELECT 1 AS CANDO INTO ##USER_" + unchecked((uint)user.GetHashCode()).ToString();
                SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.Text, sSql);
                return true;

            }
            catch (Exception ee)
            {
                ExceptionFinction.HandleOtherExption(ee, null);
                return false;
            }

        }
        public static void UserLogout(string user)
        {

            try
            {

                string sSql = "DROP TABLE ##USER_" + unchecked((uint)user.GetHashCode()).ToString();
                SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.Text, sSql);

            }
            catch (Exception ee)
            {
                ExceptionFinction.HandleOtherExption(ee, null);
            }

        }
    }
}
