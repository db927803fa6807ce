using System;
using System.Collections;
using System.Data;
using System.Windows.Forms;

namespace ZalbeRex.DataAccess.Print
{
	/// <summary>
	/// Shared by frmBatchPrint and frmCellBatchExport: the project's generated reports (ItemReports
	/// rows that have a data file, in report order) and the sheets of each that are output.
	/// </summary>
	internal class BatchReportList
	{
		private BatchReportList()
		{
		}

		/// <summary>
		/// Fills list with the report names, ticking those marked for printing, and returns the
		/// rows in the same order.
		/// </summary>
		public static DataTable Load(PrjModule module, CheckedListBox list)
		{
			DataTable dt = module.ExecuteDataset(CommandType.Text,
				"select Name, TempDataFile, exportFilename, isPrint from dbo.ItemReports where isnull(TempDataFile,'')<>'' order by SmallOrder").Tables[0];
			list.Items.Clear();
			foreach (DataRow row in dt.Rows)
			{
				int index = list.Items.Add(Convert.ToString(row["Name"]));
				if (row["isPrint"] != DBNull.Value && Convert.ToBoolean(row["isPrint"]))
					list.SetItemChecked(index, true);
			}
			return dt;
		}

		/// <summary>
		/// The 0-based sheets to output: exportFilename lists 1-based sheet numbers separated by
		/// commas ("1,3" gives sheets 0 and 2); an empty list means the first sheet only. Numbers
		/// past the last sheet are left out.
		/// </summary>
		public static int[] Sheets(object exportFilename, int totalSheets)
		{
			string s = exportFilename == null || exportFilename == DBNull.Value ? "" : exportFilename.ToString().Trim();
			ArrayList sheets = new ArrayList();
			if (s.Length == 0)
			{
				if (totalSheets > 0)
					sheets.Add(0);
			}
			else
			{
				foreach (string part in s.Split(','))
				{
					int n;
					if (int.TryParse(part.Trim(), out n) && n >= 1 && n <= totalSheets && !sheets.Contains(n - 1))
						sheets.Add(n - 1);
				}
			}
			return (int[])sheets.ToArray(typeof(int));
		}
	}
}
