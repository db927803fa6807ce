/*
 * Routes exceptions to messages for the user: grid errors appear as a warning tip on that grid,
 * while the other handlers do nothing. Every public handler returns null. Error codes and severity
 * levels are kept as named integer constants.
 */
using System;
using System.Windows.Forms;
using System.Data.SqlClient;

namespace ZalbeRex.Function
{
	public class ExceptionFinction
	{
		#region Const Variable

#pragma warning disable 0169
		public class SqlErr
		{
			static public readonly int PrimaryKey = 2627;
			static public readonly int Relation = 547;
			static public readonly int LocalNet = 11;
			static public readonly int RemoteNet = -2;
			static public readonly int SqlShutDown = 17;
		}

		public class ExceptionLevel
		{
			static public readonly int Normal = 1; 
			static public readonly int Warring = 2;
			static public readonly int Error = 4; 
		}
#pragma warning restore 0169

		#endregion
		
		#region Methods

		#region - HandleException -
		private static object HandleException(Exception exp)
		{
			// Shows only the message text in a modal box.
			MessageBox.Show(exp.Message);
			return null;
		}

		#endregion

		#region - HandleBaseGridException -
		private static object HandleSqlException(BaseGrid grid, SqlException exp)
		{
			return null;
		}

		/// <summary>
		/// A null grid returns before any message is shown; a SqlException is passed on to
		/// HandleSqlException after the tip is shown.
		/// </summary>
		public static object HandleBaseGridExption(BaseGrid grid, Exception exp)
		{
			if(grid == null)
				return null;

			BaseForm.ShowGridTip(grid, exp.Message, EnumStatusMode.Warring);
			if(exp is SqlException)
				HandleSqlException(grid, (SqlException)exp);
			
			return null;
		}
		#endregion

		#region - HandleOtherException
		public static object HandleOtherExption(Exception exp, object reserive = null)
		{
			return null;
		}
		#endregion

		#endregion

	}
}
