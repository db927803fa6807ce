/*
 * Column indexes and a data-access class for a chapter tree of rations. The constructor maps
 * m_ColIdex ID and TreeCode to columns 0 and 1. The select command takes its parameters from
 * ParameterDefine.get_SELECT_RationSort_Chapter(row).
 */
using System;
using System.Data;
using System.Data.SqlClient;

using ZalbeRex.Static;

namespace ZalbeRex.Dialog.DlgInsertDetail
{
	/// <summary>
	/// PrjRationChapter 的摘要说明。
	/// </summary>
	public class PrjRationChapterCols
	{	
		public static readonly int TreeID = 0;
		public static readonly int TreeCode = 1;
		public static readonly int Name	= 2;
		public static readonly int Range	= 3;
		public static readonly int Content = 4;
		public static readonly int RationSort = 5;
	}
	public class PrjRationChapter:PrjDataAccess
	{
		public PrjRationChapter()
		{
			this.GridCaption = "TreeID|TreeCode|章节名称|r|c|RationSort";
			// The ID and TreeCode indexes must stay equal to the TreeID and TreeCode positions in
			// the caption, so those two constants cannot be reordered alone.
			this.m_ColIdex = new ColIdexs();
			this.m_ColIdex.ID = PrjRationChapterCols.TreeID;
			this.m_ColIdex.TreeCode = PrjRationChapterCols.TreeCode;
		}
		public override SqlCommand Get_SelectCommand(object row)
		{
			SqlCommand tCmd = new SqlCommand();
			tCmd.Connection = this.m_Connection;
			tCmd.CommandType = CommandType.StoredProcedure;
			tCmd.CommandText = "[DBO].[GS_RationSort_Chapter_Select]";
			SqlParameter[] pars = ParameterDefine.get_SELECT_RationSort_Chapter(row);
			for(int i=0;i<pars.Length;i++)
				tCmd.Parameters.Add( pars[i] );
			return tCmd;
		}
		/// <summary>
		/// Adds no behaviour of its own; the grid setup done before display is entirely the base
		/// class's.
		/// </summary>
		public override void OnBeforeShowGrid(BaseGrid grid)
		{
			base.OnBeforeShowGrid(grid);
		}
	}
}
