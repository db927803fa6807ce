/*
 * Reads project items and their stored parameters through an OLE DB connection the caller opens
 * and owns, and keeps no state between calls. Most methods bind the id as a single positional
 * parameter, read the result, close the reader and return a typed object, a number or null.
 * GetItemList is the exception: it returns the reader still open, so the caller must close it.
 */
using System;
using System.Data.OleDb;
using System.Data;
using Common;

namespace ZalbeRex
{
	public class ItemDA
	{
		public ItemDA()
		{
		}

		public OleDbDataReader GetItemList(OleDbConnection cn)
		{
			// Only rows with an empty subserial are listed, ordered by import time. The columns
			// come back in the order id, serial, name, belong, belongname.
			string sqlQuery = "select id, serial, name, belong, belongname from item where subserial='' order by importtime";
			OleDbCommand cmd = new OleDbCommand("", cn);
			cmd.CommandText = sqlQuery;
			// Nothing here closes this reader or its command; the caller must finish with it
			// before reusing the connection.
			return cmd.ExecuteReader();
		}

		public OleDeriveParameter GetOleDeriveParameter(OleDbConnection cn, string id)
		{
			// A null or whitespace id returns null without touching the database.
			if (id == null || id.Trim() == "")
				return null;
			string sqlQuery = "select bj,dj,sj,zjl,qtf from itemdrive where id=? ";
			OleDbCommand cmd = new OleDbCommand("", cn);
			cmd.CommandText = sqlQuery;
			cmd.CommandType = System.Data.CommandType.Text;
			// OLE DB binds "?" markers by position, so the "@id" name is only a label and the
			// order of Add calls is what counts.
			cmd.Parameters.Add("@id", id);
			OleDbDataReader dr = cmd.ExecuteReader();

			OleDeriveParameter dirveTemp = null;
			// Only the first matching row is read, and each of the five columns maps in select
			// order to one property. With no row, null is returned.
			if(dr.Read())
			{
				dirveTemp = new OleDeriveParameter();
				dirveTemp.BaoKao = Convert.ToDouble(dr.GetValue(0));
				dirveTemp.DaJian = Convert.ToDouble(dr.GetValue(1));
				dirveTemp.ShiYan= Convert.ToDouble(dr.GetValue(2));
				dirveTemp.ZiJianLei = Convert.ToDouble(dr.GetValue(3));
				dirveTemp.QiTaFee = Convert.ToDouble(dr.GetValue(4));
			}
			dr.Close();

			return dirveTemp;
		}

		/// <summary>
		/// Reads the first matching itemparm row that is not a fee, transport or compensation row.
		/// Returns null for a blank id or when no row matches.
		/// </summary>
		public ClayTemp GetClayTemp(OleDbConnection cn, string id)
		{
			string cmdText;
			if (id == null || id.Trim() == "")
				return null;
			cmdText = "select parmvalue from itemparm where id=? and (flag is null or flag not in ('FeeSet','TransSze','Compen'))";
			OleDbCommand cmd = new OleDbCommand("", cn);
			cmd.CommandType = CommandType.Text;
			cmd.CommandText = cmdText;
			cmd.Parameters.Add("@id", id);
			OleDbDataReader dr = cmd.ExecuteReader();
			string temptr; 
			if(dr.Read())
				temptr = dr[0].ToString();
			else 
			{
				dr.Close();
				return null;
			}
			dr.Close();
			// The raw parmvalue text is handed whole to ClayTemp, which does its own parsing.
			ClayTemp clay = new ClayTemp(temptr);
			return clay;
		}

		public TransportSet GetTransportSet(OleDbConnection cn,string id)
		{
			if (id == null || id.Trim() == "")
				return null;
			OleDbCommand cmd = new OleDbCommand("", cn);
			cmd.CommandType = CommandType.Text;
			string cmdText = "select value from itemparm where id=? and flag='TransSze'";
			cmd.CommandText = cmdText;
			cmd.Parameters.Add("@id", id);
			OleDbDataReader dr = cmd.ExecuteReader();

			TransportSet transSet = null;
			// Null comes back when no TransSze row exists; GetString requires the value column to
			// be text.
			if(dr.Read())
			{
				transSet = new TransportSet(dr.GetString(0));
			}
			dr.Close();
			return transSet;
		}
		public double GetCompensationFee(OleDbConnection cn,string id)
		{
			if (id == null || id.Trim() == "")
				return 0;
			OleDbCommand cmd = new OleDbCommand("", cn);
			cmd.CommandType = CommandType.Text;
			string cmdText = "select value from itemparm where ID=? and FLAG='Compen' and NAME='移民征地补偿包干合计'";
			cmd.CommandText = cmdText;
			cmd.Parameters.Add("@id", id);
			OleDbDataReader dr = cmd.ExecuteReader();
			double compensationFee = 0;
			if (dr.Read())
				compensationFee = Convert.ToDouble(dr[0].ToString());
			dr.Close();
			return compensationFee;
		}

		public void GetFeeArray(OleDbConnection cn,string id, out double[] fee)
		{
			// The array is allocated before the id check, so a blank id still yields 13 zeros
			// rather than null.
			fee = new double[13];
			if (id == null || id.Trim() == "")
				return;
			OleDbCommand cmd = new OleDbCommand("", cn);
			cmd.CommandType = CommandType.Text;
			string cmdText = "select value,NAME from itemparm where id=? and flag='FeeSet'";
			cmd.CommandText = cmdText;
			cmd.Parameters.Add("@id", id);
			OleDbDataReader dr = cmd.ExecuteReader();

			// Each FeeSet row fills the slot fixed by its NAME. For example, NAME "JLF" with value
			// "0.5" sets fee[6] to 0.5. Unknown names are skipped, and a repeated name keeps the
			// last row read.
			while(dr.Read())
			{
				String name = dr.GetString(1);
				if (name.Equals("HTZBF"))
					fee[0] =Convert.ToDouble(dr.GetString(0));
				else if (name.Equals("SJF"))
					fee[1] =Convert.ToDouble(dr.GetString(0));
				else if (name.Equals("CJF"))
					fee[2] =Convert.ToDouble(dr.GetString(0));
				else if (name.Equals("HTJSPG"))
					fee[3] =Convert.ToDouble(dr.GetString(0));
				else if (name.Equals("DLJCF"))
					fee[4] =Convert.ToDouble(dr.GetString(0));
				else if (name.Equals("ZBF"))
					fee[5] =Convert.ToDouble(dr.GetString(0));
				else if (name.Equals("JLF"))
					fee[6] =Convert.ToDouble(dr.GetString(0));
				else if (name.Equals("CJZXF"))
					fee[7] =Convert.ToDouble(dr.GetString(0));
				else if (name.Equals("JZSYF"))
					fee[8] =Convert.ToDouble(dr.GetString(0));
				else if (name.Equals("ZBTXZPF"))
					fee[9] =Convert.ToDouble(dr.GetString(0));
				else if (name.Equals("ZDYTXZPF"))
					fee[10] =Convert.ToDouble(dr.GetString(0));
				else if (name.Equals("ZCXZPGGF"))
					fee[11] =Convert.ToDouble(dr.GetString(0));
				else if (name.Equals("ZCBCFXZPGGF"))
					fee[12] =Convert.ToDouble(dr.GetString(0));
			}
			dr.Close();
		}
	}
}
