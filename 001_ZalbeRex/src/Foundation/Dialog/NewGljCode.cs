namespace ZalbeRex.Foundation.Dialog
{
	/// <summary>
	/// 新增工料机(定额库)：asks for the code, name and unit of a new base entry of the selected
	/// ration book. The kind follows the bits the callers pass: 1 人工, 2 材料, 4 机械, 16 配合比, 64 其他项.
	/// isCanAdd is true only after OK with a code and a name; _gljcode, _name and _unit then hold
	/// the entry. A code already in the ration book is refused by the insert procedure.
	/// </summary>
	public class NewGljCode : ZalbeRex.Dialog.Common.NewGljCode
	{
		private PrjModuleFoundation _module;

		public NewGljCode(PrjModuleFoundation module, int type)
			: base(type)
		{
			_module = module;
			string units = "";
			switch (type)
			{
				case 1: this.Text = "新增人工"; units = "工日|工时|组班|组日|%|元|元/人年"; break;
				case 2: this.Text = "新增材料"; units = "元|%|根|吨|t|kg|m|m\uE001|m\uE000|个|套|条"; break;
				case 4: this.Text = "新增机械"; units = "台时|台班|组时|组班|元|%"; break;
				case 16: this.Text = "新增配合比"; units = "m\uE000|m\uE001|t"; break;
				case 64: this.Text = "新增其他项"; units = "元|%"; break;
				default: this.Text = "新增"; break;
			}
			AddUnits(units);
		}

		/// <summary>Not looked up here: the insert procedure refuses a used code.</summary>
		protected override bool CodeExists(string code)
		{
			return false;
		}
	}
}
