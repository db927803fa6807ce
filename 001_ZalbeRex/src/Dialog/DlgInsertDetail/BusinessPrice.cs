/*
 * Three data-access classes for the insert dialog (machine, manual and material lists), each
 * paired with a Cols class of column indexes. Each access class sets GridCaption to a
 * pipe-separated header in its constructor. Each overrides Get_SelectCommand to build a
 * stored-procedure command on the inherited m_Connection, with parameters from
 * ParameterDefine.get_SelectPar_For_InsertDialog_Par(row). Each Cols index must stay at the same
 * position as its header in the caption, so reordering one without the other misaligns the grid.
 */
using System.Data;
using System.Data.SqlClient;

using ZalbeRex.Static;

namespace ZalbeRex.Dialog.DlgInsertDetail
{
	/// <summary>
	/// PrjMachineMain Class
	/// </summary>
	public class PrjMachineMainCols
	{	
		/// <summary>
		/// Positions 0 to 8 line up with the nine headers set in the PrjMachineMain constructor.
		/// Unlike PrjManualCols these fields are not readonly, so any assignment elsewhere changes
		/// the index for every user.
		/// </summary>
		public static int GLJCode = 0;
		public static int	Name	= 1;
		public static int	Spell	= 2;
		public static int	Unit	= 3 ;
		public static int	GGName	= 4 ;
		public static int	GGNumeric	= 5 ;
		public static int	Price	= 6 ;
		public static int	LimitPrice	= 7 ;
		public static int	Memo	= 8 ;
	}
	public class PrjMachineMain:PrjDataAccess
	{
		public PrjMachineMain()
		{
			// Nine headers, in the order of PrjMachineMainCols; the price caption sits at index 6.
			this.GridCaption = "代号|名称|Spell|单位|规格名称|规格|预算价格|基价|备注";
		}
		public override SqlCommand Get_SelectCommand(object row)
		{
			SqlCommand tCmd = new SqlCommand();
			tCmd.Connection = this.m_Connection;
			tCmd.CommandType = CommandType.StoredProcedure;
			tCmd.CommandText = "GS_Machine_Select_For_InsertDialog";
			// The whole parameter set comes from the row passed in; the three classes here share
			// this builder and differ only in procedure name.
			SqlParameter[] pars = ParameterDefine.get_SelectPar_For_InsertDialog_Par(row);
			for(int i=0; i<pars.Length; i++) {
				tCmd.Parameters.Add( pars[i] );
			}
			return tCmd;
		}
	}

	/// <summary>
	/// PrjManual Class
	/// </summary>
	public class PrjManualCols
	{	
		/// <summary>
		/// Only seven columns here, with Price at 4 rather than 6 as in PrjMachineMainCols, so
		/// indexes from one Cols class cannot be used on another grid.
		/// </summary>
		public static readonly int GljCode = 0;
		public static readonly int Name	= 1;
		public static readonly int Spell = 2;
		public static readonly int Unit	= 3 ;
		public static readonly int Price	= 4 ;
		public static readonly int LimitPrice	= 5 ;
		public static readonly int Memo	= 6 ;
	}
	public class PrjManual:PrjDataAccess
	{
		public PrjManual()
		{
			// Seven headers matching PrjManualCols positions 0 to 6.
			this.GridCaption = "编号|名称|Spell|单位|单价|基价|备注";
		}
		public override SqlCommand Get_SelectCommand(object row)
		{
			SqlCommand tCmd = new SqlCommand();
			tCmd.Connection = this.m_Connection;
			tCmd.CommandType = CommandType.StoredProcedure;
			tCmd.CommandText = "GS_Manual_Select_For_InsertDialog";
			SqlParameter[] pars = ParameterDefine.get_SelectPar_For_InsertDialog_Par(row);
			for(int i=0; i<pars.Length; i++) {
				tCmd.Parameters.Add( pars[i] );
			}
			return tCmd;
		}
	}

	/// <summary>
	/// PrjMaterialDetail Class
	/// </summary>
	public class PrjMaterialDetailCols
	{	
		/// <summary>
		/// Every name carries a Col prefix; Coltreeid is the last column at 8, after Memo.
		/// </summary>
		public static int ColGLjCode = 0;
		public static int ColName	= 1;
		public static int ColSpell	= 2;
		public static int ColUnit	= 3;
		public static int ColPrice	= 4;
		public static int ColLimitPrice	= 5;
		public static int ColIsMainMaterial	= 6 ;
		public static int ColMemo	= 7 ;
		public static int Coltreeid	= 8 ;
	}
	public class PrjMaterialDetail:PrjDataAccess
	{
		public PrjMaterialDetail()
		{
			// Nine headers, with treeid last to match Coltreeid.
			this.GridCaption = "代号|名称|Spell|单位|价格|基价|是否主材|备注|treeid";
		}
		public override SqlCommand Get_SelectCommand(object row)
		{
			SqlCommand tCmd = new SqlCommand();
			tCmd.Connection = this.m_Connection;
			tCmd.CommandType = CommandType.StoredProcedure;
			tCmd.CommandText = "GS_Material_Select_For_InsertDialog";
			SqlParameter[] pars = ParameterDefine.get_SelectPar_For_InsertDialog_Par(row);
			for(int i=0; i<pars.Length; i++) {
				tCmd.Parameters.Add( pars[i] );
			}
			return tCmd;
		}
	}
}
