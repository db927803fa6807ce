// Part of the maker's library "Common", written for this build from its callers in 001_ZalbeRex
// (ItemDA reads these values from the itemdrive and itemparm tables of an old OleDb project).
using System;

namespace Common
{
	/// <summary>
	/// The five derived fees of a project (itemdrive: bj, dj, sj, zjl, qtf).
	/// </summary>
	public class OleDeriveParameter
	{
		private double baoKao;
		private double daJian;
		private double shiYan;
		private double ziJianLei;
		private double qiTaFee;

		public OleDeriveParameter()
		{
		}

		/// <summary>itemdrive.bj</summary>
		public double BaoKao
		{
			get { return baoKao; }
			set { baoKao = value; }
		}

		/// <summary>itemdrive.dj</summary>
		public double DaJian
		{
			get { return daJian; }
			set { daJian = value; }
		}

		/// <summary>itemdrive.sj</summary>
		public double ShiYan
		{
			get { return shiYan; }
			set { shiYan = value; }
		}

		/// <summary>itemdrive.zjl</summary>
		public double ZiJianLei
		{
			get { return ziJianLei; }
			set { ziJianLei = value; }
		}

		/// <summary>itemdrive.qtf</summary>
		public double QiTaFee
		{
			get { return qiTaFee; }
			set { qiTaFee = value; }
		}
	}

	/// <summary>
	/// The clay parameter of a project (the parmvalue of its itemparm row).
	/// </summary>
	public class ClayTemp
	{
		public ClayTemp(string parmValue)
		{
		}
	}

	/// <summary>
	/// The transport setting of a project (itemparm row with flag 'TransSze').
	/// </summary>
	public class TransportSet
	{
		public TransportSet(string value)
		{
		}
	}
}
