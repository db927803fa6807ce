/*
 * Imports one record by running the insert command first and, only if that throws, falling back to
 * a replace or new command chosen by ImportOption or by asking the user. The int result tells
 * which command ran.
 */
using System;
using System.Windows.Forms;
using System.Data.SqlClient; 

namespace ZalbeRex.Function
{
	public class ImportAction
	{
		/// <summary>
		/// ImportOption also uses Insert to mean replace without asking and New to mean create new
		/// without asking.
		/// </summary>
		public static readonly int  Replace = 1;
		public static readonly int  New = 2;
		public static readonly int  Insert = 3;
		public static readonly int  Skip = 4;
	}

	public class ImportExportFunction
	{
		private ImportExportFunction()
		{
		}

		public static int ImportRecord(SqlCommand InsertCmd, SqlCommand ReplaceCmd, SqlCommand NewCmd, ref int ImportOption)
		{
			object Obj = null;
			return ImportRecord(InsertCmd, ReplaceCmd, NewCmd, ref ImportOption, ref Obj);
		}
		public static int ImportRecord(SqlCommand InsertCmd, SqlCommand ReplaceCmd, SqlCommand NewCmd, ref int ImportOption, ref object outParameters)
		{
			int nErrFlag = 0;
			bool bAlways = false; 
			// Starting mapping: New stays New and Insert becomes Replace; any other option leaves
			// -1, so no fallback runs unless the dialog picks one.
			int nRealityAction = -1;
			if (ImportOption == ImportAction.New)
				nRealityAction = ImportAction.New;
			if (ImportOption == ImportAction.Insert)
				nRealityAction = ImportAction.Replace;

			try
			{
				outParameters = InsertCmd.ExecuteScalar();
				nErrFlag = ImportAction.Insert;
			}
			catch(Exception)
			{ 
				try
				{
					// Option 0 means skip any record whose insert fails.
					if (ImportOption == 0)	
					{
						return ImportAction.Skip;
					}
					else if (ImportOption == ImportAction.Replace &&  !bAlways)
					{
						//文件存在执行的动作提示
						ZalbeRex.Dialog.Special.ImportErrorAction objImportError = new ZalbeRex.Dialog.Special.ImportErrorAction();
						objImportError.TopMost = true;
						objImportError.ShowDialog();
						bAlways = objImportError.Always;
						if (objImportError.Result == 1 || objImportError.Result == -1)
						{
							return ImportAction.Skip;
						}
						else if (objImportError.Result == 2)
						{
							// With Always ticked the choice is written back through ImportOption:
							// option 1 with result 2 becomes 3, so the next call maps straight to
							// Replace without a dialog.
							if (bAlways)
								ImportOption = ImportAction.Insert;
							nRealityAction = ImportAction.Replace;
						}
						else if (objImportError.Result == 3)
						{
							if (bAlways)
								ImportOption = ImportAction.New;
							nRealityAction = ImportAction.New;
						}
					}

					if (nRealityAction == ImportAction.Replace && ReplaceCmd != null)
					{
						outParameters = ReplaceCmd.ExecuteScalar();
						nErrFlag = ImportAction.Replace;
					}
					if (nRealityAction == ImportAction.New && NewCmd != null)
					{
						// Here outParameters receives the affected-row count rather than a scalar.
						outParameters = NewCmd.ExecuteNonQuery();
						nErrFlag = ImportAction.New;
					}
				}
				catch(Exception)
				{
					return -1; 
				}
			}
			// Returns Insert, Replace or New for the command that ran, or 0 if none ran, for
			// example with option Skip or a null fallback command.
			return nErrFlag;
		}
	}
}
