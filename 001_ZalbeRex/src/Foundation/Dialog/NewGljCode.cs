using System;
using System.Data;
using System.Data.SqlClient;

namespace ZalbeRex.Foundation.Dialog
{
	/// <summary>
	/// 新增工料机(定额库)：asks for the code, name and unit of a new base entry of the selected
	/// ration book. The kind follows the bits the callers pass: 1 人工, 2 材料, 4 机械, 16 配合比, 64 其他项.
	/// isCanAdd is true only after OK with a code that is not used yet; _gljcode, _name and _unit
	/// then hold the entry.
	/// </summary>
	public class NewGljCode : ZalbeRex.Dialog.Common.NewGljCode
	{
		private PrjModuleFoundation _module;
		private string _table;

		public NewGljCode(PrjModuleFoundation module, int type)
			: base(type)
		{
			_module = module;
			string units = "";
			switch (type)
			{
				case 1: this.Text = "新增人工"; units = "工日|工时|组班|组日|%|元|元/人年"; _table = "GljManual"; break;
				case 2: this.Text = "新增材料"; units = "元|%|根|吨|t|kg|m|m\uE001|m\uE000|个|套|条"; _table = "GljMaterial"; break;
				case 4: this.Text = "新增机械"; units = "台时|台班|组时|组班|元|%"; _table = "GljMachine"; break;
				case 16: this.Text = "新增配合比"; units = "m\uE000|m\uE001|t"; _table = "GljAssort"; break;
				case 64: this.Text = "新增其他项"; units = "元|%"; _table = "GljSemi"; break;
				default: this.Text = "新增"; break;
			}
			AddUnits(units);
		}

		/// <summary>
		/// True when the code is already taken in the kind's table, within the selected ration book
		/// (materials are one list for all books).
		/// </summary>
		protected override bool CodeExists(string code)
		{
			string sql = "select count(*) from dbo." + _table + " where GljCode=@Code";
			if (_table != "GljMaterial")
				sql += " and RationSort=@RationSort";
			object o = _module.ExecuteScalar(CommandType.Text, sql, new SqlParameter("@Code", code), new SqlParameter("@RationSort", _module.WorldSelectRationsort));
			return Convert.ToInt32(o) > 0;
		}
	}
}
