/*
 * Recomputes the fee rows of a priced project tree and then totals the tree, making two passes
 * over the same list of grid nodes. The first pass reads each row's memo text. When the memo holds
 * a recognised fee placeholder, the pass gets that fee from the amounts that
 * GetCurrentFoundationSbFee returns, then writes it to ProjTable, to the grid's price cell, or to
 * both. Which placeholders are recognised depends on TheItemForm._type and on the project's
 * RationSortID. The second pass sorts every row into one of five kinds: sum, parent, drive-fee,
 * installation or plain. It settles each row's amount and totals through the matching Aggrate
 * helper and adds the row's fixed total and total to the result array. The first pass finishes
 * before the second begins, so every fee price is in place when totals are recalculated.
 */
using System;
using System.Data;
using System.Collections;
using VbLibrary;
using C1.Win.C1FlexGrid;
using System.Windows.Forms;
namespace ZalbeRex.PrjStepGys
{
 		public partial class BasePrjStepGys:PrjDataAccess
		{
      /// <summary>
			/// 汇总计算用，主调数据库
			/// </summary>
			/// <param name="_rows"></param>
			/// <returns></returns>
			private double [] AggreteFunction(ArrayList _rows,int []cols,int colPercent)
			{
        // A null row list returns null instead of an array. An empty list returns an array of
        // zeros whose length is cols.Length. Only the length of cols is read here, and the second
        // pass writes elements 0 and 1, so cols needs at least two entries whenever a row is
        // present.
        if(_rows==null)
					return null;
        // _grid and TheGrid are the same grid. Memo, tree ID and tree code are read with
        // TheGrid.ColFixed added to a PrjStepGysCols offset, while price, total, amount and
        // calculation-base cells are addressed by the col fields directly.
        BaseGrid _grid=TheGrid;
        // Element 0 collects the rows' fixed totals and element 1 their totals. Any other element
        // changes only inside the helpers that receive this array.
        double[] dResult=new double[cols.Length];
				// Running hand-price accumulators, passed by ref to AggrateDriveFeeRow and
				// AggrateInstFeeRow. They start at zero and change only in the second pass.
				double dDriveHandPrice=0,dInstallHandPrice=0;
        //根据主调数据库来计算价格
        for(int i=0;i<_rows.Count;i++)
        {
          // Each list entry must be a C1FlexGrid Node, or the cast throws. Its Row is the object
          // that both passes read and write.
          Row _row=((C1.Win.C1FlexGrid.Node)_rows[i]).Row;
          // Placeholders are found with IndexOf, so one may sit anywhere in the memo. Within each
          // group the first test that matches, in code order, decides the row.
          string strMemo=_row[TheGrid.ColFixed+PrjStepGysCols.colMemo].ToString();
          // Form type 4 uses the GF_ and FD_ fee calculators. Every other form type goes to the
          // else branch further down, which has a separate set of placeholders.
          if(TheItemForm._type==4)
          {
              // RationSortID 90022 selects the GF_ calculators. Any other value under type 4
              // selects the FD_ calculators, which are split into 陆上 and 海上 placeholder groups.
              if(TheModule.m_PrjProperty.RationSortID==90022)
              {
                // Every block in this group follows one pattern. GetCurrentFoundationSbFee fills
                // the three ref values for this row, and a fee is computed from them. The sortid 5
                // record with this row's TreeID gets Price set to the fee and total set to
                // fee*amount/(100*PriceBase). For example, fee 5, amount 2,000,000 and PriceBase
                // 10000 give 5*2,000,000/(100*10000) = 10.
                if(strMemo.IndexOf("{工程建设管理费}")>=0)    //{工程建设管理费}
                  {
              	      double TempPrice=0,TempSbPrice=0,TempInstPrice=0;
                      string endPrice;
                      //插入价格
                      GetCurrentFoundationSbFee(_row.Index,ref TempPrice,ref TempSbPrice,ref TempInstPrice);
                      // The management fee is computed on TempPrice+TempSbPrice. Most blocks in
                      // this group use the same base; the exceptions say so.
                      double _totalAmount=GF_GetGCJSGLfee(TempPrice+TempSbPrice);
                      endPrice="Update dbo.ProjTable Set Price={0},total={0}*amount/(100*{2}) where sortid=5 and  treeid= {1}";
                      // The same fee fills both {0} places, so the stored price and the total
                      // derived from it always agree. TreeID goes in unquoted, as a number.
                      endPrice=string.Format(endPrice,_totalAmount,_row[TheGrid.ColFixed+PrjStepGysCols.colTreeID].ToString(),PriceBase);
                      TheModule.ExecuteNonQuery(CommandType.Text,endPrice);
                      // Only the price cell is written in the grid. The grid's total cell is read
                      // again in the second pass.
                      _grid[_row.Index,colPrice]=_totalAmount;
                      // continue applies at most one placeholder per row and skips the remaining
                      // tests.
                      continue;
                  }

                  if(strMemo.IndexOf("{工程建设监理费}")>=0)     //{工程建设监理费}
                  {
                      double TempPrice=0,TempSbPrice=0,TempInstPrice=0;
                      string endPrice;
                      //插入价格
                      GetCurrentFoundationSbFee(_row.Index,ref TempPrice,ref TempSbPrice,ref TempInstPrice);
                      // Same pattern as above, but GF_GetGCJSJLfee computes the fee on the same
                      // combined base.
                      double _totalAmount=GF_GetGCJSJLfee(TempPrice+TempSbPrice);
                      endPrice="Update dbo.ProjTable Set Price={0},total={0}*amount/(100*{2}) where sortid=5 and  treeid= {1}";
                      endPrice=string.Format(endPrice,_totalAmount,_row[TheGrid.ColFixed+PrjStepGysCols.colTreeID].ToString(),PriceBase);
                      TheModule.ExecuteNonQuery(CommandType.Text,endPrice);
                      _grid[_row.Index,colPrice]=_totalAmount;
                      continue;
                  }

                  if(strMemo.IndexOf("{项目咨询服务费}")>=0)    //{项目咨询服务费}
                  {
                      double TempPrice=0,TempSbPrice=0,TempInstPrice=0;
                      string endPrice;
                      //插入价格
                      GetCurrentFoundationSbFee(_row.Index,ref TempPrice,ref TempSbPrice,ref TempInstPrice);
                      // GF_GetXMZXfee computes the fee on TempPrice+TempSbPrice. The record is
                      // then updated by TreeID as in the blocks above.
                      double _totalAmount=GF_GetXMZXfee(TempPrice+TempSbPrice);
                      endPrice="Update dbo.ProjTable Set Price={0},total={0}*amount/(100*{2}) where sortid=5 and  treeid= {1}";
                      endPrice=string.Format(endPrice,_totalAmount,_row[TheGrid.ColFixed+PrjStepGysCols.colTreeID].ToString(),PriceBase);
                      TheModule.ExecuteNonQuery(CommandType.Text,endPrice);
                      _grid[_row.Index,colPrice]=_totalAmount;
                      continue;
                  }

                  if(strMemo.IndexOf("{项目技术经济评审费}")>=0)    //{项目技术经济评审费}
                  {
                      double TempPrice=0,TempSbPrice=0,TempInstPrice=0;
                      string endPrice;
                      //插入价格
                      GetCurrentFoundationSbFee(_row.Index,ref TempPrice,ref TempSbPrice,ref TempInstPrice);
                      // GF_GetXMJSPSfee computes the fee on the combined base.
                      double _totalAmount=GF_GetXMJSPSfee(TempPrice+TempSbPrice);
                      endPrice="Update dbo.ProjTable Set Price={0},total={0}*amount/(100*{2}) where sortid=5 and  treeid= {1}";
                      endPrice=string.Format(endPrice,_totalAmount,_row[TheGrid.ColFixed+PrjStepGysCols.colTreeID].ToString(),PriceBase);
                      TheModule.ExecuteNonQuery(CommandType.Text,endPrice);
                      _grid[_row.Index,colPrice]=_totalAmount;
                      continue;
                  }

                  if(strMemo.IndexOf("{项目验收费}")>=0)     //{项目验收费}
                  {
                      double TempPrice=0,TempSbPrice=0,TempInstPrice=0;
                      string endPrice;
                      //插入价格
                      GetCurrentFoundationSbFee(_row.Index,ref TempPrice,ref TempSbPrice,ref TempInstPrice);
                      // GF_GetXMYSfee computes the fee on the combined base.
                      double _totalAmount=GF_GetXMYSfee(TempPrice+TempSbPrice);
                      endPrice="Update dbo.ProjTable Set Price={0},total={0}*amount/(100*{2}) where sortid=5 and  treeid= {1}";
                      endPrice=string.Format(endPrice,_totalAmount,_row[TheGrid.ColFixed+PrjStepGysCols.colTreeID].ToString(),PriceBase);
                      TheModule.ExecuteNonQuery(CommandType.Text,endPrice);
                      _grid[_row.Index,colPrice]=_totalAmount;
                      continue;
                  }

                  if(strMemo.IndexOf("{生产准备费}")>=0)    //{生产准备费}
                  {
                      double TempPrice=0,TempSbPrice=0,TempInstPrice=0;
                      string endPrice;
                      //插入价格
                      GetCurrentFoundationSbFee(_row.Index,ref TempPrice,ref TempSbPrice,ref TempInstPrice);
                      // This fee uses TempPrice alone as its base, not TempPrice+TempSbPrice. It
                      // is the last test in the group, so falling out of the block ends the
                      // iteration, just as continue would.
                      double _totalAmount=GF_GetSCZBfee(TempPrice);
                      endPrice="Update dbo.ProjTable Set Price={0},total={0}*amount/(100*{2}) where sortid=5 and  treeid= {1}";
                      endPrice=string.Format(endPrice,_totalAmount,_row[TheGrid.ColFixed+PrjStepGysCols.colTreeID].ToString(),PriceBase);
                      TheModule.ExecuteNonQuery(CommandType.Text,endPrice);
                      _grid[_row.Index,colPrice]=_totalAmount;
                  }
              }
              else
              {
                  // Land (陆上) fees under the FD_ calculators. The first six take
                  // TempPrice+TempSbPrice as their base.
                  if(strMemo.IndexOf("{(陆上)建设管理费}")>=0)		//{(陆上)建设管理费}
                  {
                      double TempPrice=0,TempSbPrice=0,TempInstPrice=0;
                      string endPrice;
                      //插入价格
                      GetCurrentFoundationSbFee(_row.Index,ref TempPrice,ref TempSbPrice,ref TempInstPrice);
                      double _totalAmount=FD_GetGCJSGLfee(TempPrice+TempSbPrice);
                      endPrice="Update dbo.ProjTable Set Price={0},total={0}*amount/(100*{2}) where sortid=5 and  treeid= {1}";
                      endPrice=string.Format(endPrice,_totalAmount,_row[TheGrid.ColFixed+PrjStepGysCols.colTreeID].ToString(),PriceBase);
                      TheModule.ExecuteNonQuery(CommandType.Text,endPrice);
                      _grid[_row.Index,colPrice]=_totalAmount;
                      continue;
                  }

                  if(strMemo.IndexOf("{(陆上)监理费}")>=0)	//{(陆上)监理费}
                  {
                      double TempPrice=0,TempSbPrice=0,TempInstPrice=0;
                      string endPrice;
                      //插入价格
                      GetCurrentFoundationSbFee(_row.Index,ref TempPrice,ref TempSbPrice,ref TempInstPrice);
                      // FD_GetGCJSJLfee computes the fee on the combined base, and the sortid 5
                      // record for this TreeID is updated.
                      double _totalAmount=FD_GetGCJSJLfee(TempPrice+TempSbPrice);
                      endPrice="Update dbo.ProjTable Set Price={0},total={0}*amount/(100*{2}) where sortid=5 and  treeid= {1}";
                      endPrice=string.Format(endPrice,_totalAmount,_row[TheGrid.ColFixed+PrjStepGysCols.colTreeID].ToString(),PriceBase);
                      TheModule.ExecuteNonQuery(CommandType.Text,endPrice);
                      _grid[_row.Index,colPrice]=_totalAmount;
                      continue;
                  }

                  if(strMemo.IndexOf("{(陆上)咨询服务费}")>=0)	//{(陆上)咨询服务费}
                  {
                      double TempPrice=0,TempSbPrice=0,TempInstPrice=0;
                      string endPrice;
                      //插入价格
                      GetCurrentFoundationSbFee(_row.Index,ref TempPrice,ref TempSbPrice,ref TempInstPrice);
                      // FD_GetXMZXfee computes the fee on the combined base.
                      double _totalAmount=FD_GetXMZXfee(TempPrice+TempSbPrice);
                      endPrice="Update dbo.ProjTable Set Price={0},total={0}*amount/(100*{2}) where sortid=5 and  treeid= {1}";
                      endPrice=string.Format(endPrice,_totalAmount,_row[TheGrid.ColFixed+PrjStepGysCols.colTreeID].ToString(),PriceBase);
                      TheModule.ExecuteNonQuery(CommandType.Text,endPrice);
                      _grid[_row.Index,colPrice]=_totalAmount;
                      continue;
                  }

                  if(strMemo.IndexOf("{(陆上)评审费}")>=0)	//{(陆上)评审费}
                  {
                      double TempPrice=0,TempSbPrice=0,TempInstPrice=0;
                      string endPrice;
                      //插入价格
                      GetCurrentFoundationSbFee(_row.Index,ref TempPrice,ref TempSbPrice,ref TempInstPrice);
                      // FD_GetXMJSPSfee computes the fee on the combined base.
                      double _totalAmount=FD_GetXMJSPSfee(TempPrice+TempSbPrice);
                      endPrice="Update dbo.ProjTable Set Price={0},total={0}*amount/(100*{2}) where sortid=5 and  treeid= {1}";
                      endPrice=string.Format(endPrice,_totalAmount,_row[TheGrid.ColFixed+PrjStepGysCols.colTreeID].ToString(),PriceBase);
                      TheModule.ExecuteNonQuery(CommandType.Text,endPrice);
                      _grid[_row.Index,colPrice]=_totalAmount;
                      continue;
                  }

                  if(strMemo.IndexOf("{(陆上)验收费}")>=0)	//{(陆上)验收费}
                  {
                      double TempPrice=0,TempSbPrice=0,TempInstPrice=0;
                      string endPrice;
                      //插入价格
                      GetCurrentFoundationSbFee(_row.Index,ref TempPrice,ref TempSbPrice,ref TempInstPrice);
                      // FD_GetXMYSfee computes the fee on the combined base.
                      double _totalAmount=FD_GetXMYSfee(TempPrice+TempSbPrice);
                      endPrice="Update dbo.ProjTable Set Price={0},total={0}*amount/(100*{2}) where sortid=5 and  treeid= {1}";
                      endPrice=string.Format(endPrice,_totalAmount,_row[TheGrid.ColFixed+PrjStepGysCols.colTreeID].ToString(),PriceBase);
                      TheModule.ExecuteNonQuery(CommandType.Text,endPrice);
                      _grid[_row.Index,colPrice]=_totalAmount;
                      continue;
                  }

                  if(strMemo.IndexOf("{(陆上)培训及进场费}")>=0)	//{(陆上)培训及进场费}
                  {
                      double TempPrice=0,TempSbPrice=0,TempInstPrice=0;
                      string endPrice;
                      //插入价格
                      GetCurrentFoundationSbFee(_row.Index,ref TempPrice,ref TempSbPrice,ref TempInstPrice);
                      // The training fee takes TempSbPrice alone as its base.
                      double _totalAmount=FD_GetPX2TQJCfee(TempSbPrice);
                      endPrice="Update dbo.ProjTable Set Price={0},total={0}*amount/(100*{2}) where sortid=5 and  treeid= {1}";
                      endPrice=string.Format(endPrice,_totalAmount,_row[TheGrid.ColFixed+PrjStepGysCols.colTreeID].ToString(),PriceBase);
                      TheModule.ExecuteNonQuery(CommandType.Text,endPrice);
                      _grid[_row.Index,colPrice]=_totalAmount;
                      continue;
                  }

                  if(strMemo.IndexOf("{(陆上)管理用具购置费}")>=0)	//{(陆上)管理用具购置费}
                  {
                      double TempPrice=0,TempSbPrice=0,TempInstPrice=0;
                      string endPrice;
                      //插入价格
                      GetCurrentFoundationSbFee(_row.Index,ref TempPrice,ref TempSbPrice,ref TempInstPrice);
                      // The management-utensil fee also takes TempSbPrice alone.
                      double _totalAmount=FD_GetGLYJGZfee(TempSbPrice);
                      endPrice="Update dbo.ProjTable Set Price={0},total={0}*amount/(100*{2}) where sortid=5 and  treeid= {1}";
                      endPrice=string.Format(endPrice,_totalAmount,_row[TheGrid.ColFixed+PrjStepGysCols.colTreeID].ToString(),PriceBase);
                      TheModule.ExecuteNonQuery(CommandType.Text,endPrice);
                      _grid[_row.Index,colPrice]=_totalAmount;
                      continue;
                  }

                  if(strMemo.IndexOf("{(陆上)工器具及家具购置费}")>=0)	//{(陆上)工器具及家具购置费}
                  {
                      double TempPrice=0,TempSbPrice=0,TempInstPrice=0;
                      string endPrice;
                      //插入价格
                      GetCurrentFoundationSbFee(_row.Index,ref TempPrice,ref TempSbPrice,ref TempInstPrice);
                      // The tool-and-furniture fee takes TempPrice alone.
                      double _totalAmount=FD_Getgjscjjgzfee(TempPrice);
                      endPrice="Update dbo.ProjTable Set Price={0},total={0}*amount/(100*{2}) where sortid=5 and  treeid= {1}";
                      endPrice=string.Format(endPrice,_totalAmount,_row[TheGrid.ColFixed+PrjStepGysCols.colTreeID].ToString(),PriceBase);
                      TheModule.ExecuteNonQuery(CommandType.Text,endPrice);
                      _grid[_row.Index,colPrice]=_totalAmount;
                      continue;
                  }

                  // Sea (海上) fees use the _Sea calculators. The first five take
                  // TempPrice+TempSbPrice, and the last three take TempSbPrice alone.
                  if(strMemo.IndexOf("{(海上)建设管理费}")>=0)	//{(海上)建设管理费}
                  {
                      double TempPrice=0,TempSbPrice=0,TempInstPrice=0;
                      string endPrice;
                      //插入价格
                      GetCurrentFoundationSbFee(_row.Index,ref TempPrice,ref TempSbPrice,ref TempInstPrice);
                      double _totalAmount=FD_GetGcjsglfee_Sea(TempPrice+TempSbPrice);
                      endPrice="Update dbo.ProjTable Set Price={0},total={0}*amount/(100*{2}) where sortid=5 and  treeid= {1}";
                      endPrice=string.Format(endPrice,_totalAmount,_row[TheGrid.ColFixed+PrjStepGysCols.colTreeID].ToString(),PriceBase);
                      TheModule.ExecuteNonQuery(CommandType.Text,endPrice);
                      _grid[_row.Index,colPrice]=_totalAmount;
                      continue;
                  }

                  if(strMemo.IndexOf("{(海上)监理费}")>=0)	//{(海上)监理费}
                  {
                      double TempPrice=0,TempSbPrice=0,TempInstPrice=0;
                      string endPrice;
                      //插入价格
                      GetCurrentFoundationSbFee(_row.Index,ref TempPrice,ref TempSbPrice,ref TempInstPrice);
                      // FD_GetGcjsjlfee_Sea computes the fee on the combined base.
                      double _totalAmount=FD_GetGcjsjlfee_Sea(TempPrice+TempSbPrice);
                      endPrice="Update dbo.ProjTable Set Price={0},total={0}*amount/(100*{2}) where sortid=5 and  treeid= {1}";
                      endPrice=string.Format(endPrice,_totalAmount,_row[TheGrid.ColFixed+PrjStepGysCols.colTreeID].ToString(),PriceBase);
                      TheModule.ExecuteNonQuery(CommandType.Text,endPrice);
                      _grid[_row.Index,colPrice]=_totalAmount;
                      continue;
                  }

                  if(strMemo.IndexOf("{(海上)咨询服务费}")>=0)	//{(海上)咨询服务费}
                  {
                      double TempPrice=0,TempSbPrice=0,TempInstPrice=0;
                      string endPrice;
                      //插入价格
                      GetCurrentFoundationSbFee(_row.Index,ref TempPrice,ref TempSbPrice,ref TempInstPrice);
                      // FD_GetXMJBZXFWfee_Sea computes the fee on the combined base.
                      double _totalAmount=FD_GetXMJBZXFWfee_Sea(TempPrice+TempSbPrice);
                      endPrice="Update dbo.ProjTable Set Price={0},total={0}*amount/(100*{2}) where sortid=5 and  treeid= {1}";
                      endPrice=string.Format(endPrice,_totalAmount,_row[TheGrid.ColFixed+PrjStepGysCols.colTreeID].ToString(),PriceBase);
                      TheModule.ExecuteNonQuery(CommandType.Text,endPrice);
                      _grid[_row.Index,colPrice]=_totalAmount;
                      continue;
                  }

                  if(strMemo.IndexOf("{(海上)评审费}")>=0)	//{(海上)评审费}
                  {
                      double TempPrice=0,TempSbPrice=0,TempInstPrice=0;
                      string endPrice;
                      //插入价格
                      GetCurrentFoundationSbFee(_row.Index,ref TempPrice,ref TempSbPrice,ref TempInstPrice);
                      // FD_GetXMJJJSPSfee_Sea computes the fee on the combined base.
                      double _totalAmount=FD_GetXMJJJSPSfee_Sea(TempPrice+TempSbPrice);
                      endPrice="Update dbo.ProjTable Set Price={0},total={0}*amount/(100*{2}) where sortid=5 and  treeid= {1}";
                      endPrice=string.Format(endPrice,_totalAmount,_row[TheGrid.ColFixed+PrjStepGysCols.colTreeID].ToString(),PriceBase);
                      TheModule.ExecuteNonQuery(CommandType.Text,endPrice);
                      _grid[_row.Index,colPrice]=_totalAmount;
                      continue;
                  }

                  if(strMemo.IndexOf("{(海上)验收费}")>=0)	//{(海上)验收费}
                  {
                      double TempPrice=0,TempSbPrice=0,TempInstPrice=0;
                      string endPrice;
                      //插入价格
                      GetCurrentFoundationSbFee(_row.Index,ref TempPrice,ref TempSbPrice,ref TempInstPrice);
                      // FD_GetXMYSfee_Sea computes the fee on the combined base.
                      double _totalAmount=FD_GetXMYSfee_Sea(TempPrice+TempSbPrice);
                      endPrice="Update dbo.ProjTable Set Price={0},total={0}*amount/(100*{2}) where sortid=5 and  treeid= {1}";
                      endPrice=string.Format(endPrice,_totalAmount,_row[TheGrid.ColFixed+PrjStepGysCols.colTreeID].ToString(),PriceBase);
                      TheModule.ExecuteNonQuery(CommandType.Text,endPrice);
                      _grid[_row.Index,colPrice]=_totalAmount;
                      continue;
                  }

                  if(strMemo.IndexOf("{(海上)培训及进场费}")>=0)	//{(海上)培训及进场费}
                  {
                      double TempPrice=0,TempSbPrice=0,TempInstPrice=0;
                      string endPrice;
                      //插入价格
                      GetCurrentFoundationSbFee(_row.Index,ref TempPrice,ref TempSbPrice,ref TempInstPrice);
                      // The sea training fee takes TempSbPrice alone.
                      double _totalAmount=FD_GetSCRYPXfee_Sea(TempSbPrice);
                      endPrice="Update dbo.ProjTable Set Price={0},total={0}*amount/(100*{2}) where sortid=5 and  treeid= {1}";
                      endPrice=string.Format(endPrice,_totalAmount,_row[TheGrid.ColFixed+PrjStepGysCols.colTreeID].ToString(),PriceBase);
                      TheModule.ExecuteNonQuery(CommandType.Text,endPrice);
                      _grid[_row.Index,colPrice]=_totalAmount;
                      continue;
                  }

                  if(strMemo.IndexOf("{(海上)管理用具购置费}")>=0)	//{(海上)管理用具购置费}
                  {
                      double TempPrice=0,TempSbPrice=0,TempInstPrice=0;
                      string endPrice;
                      //插入价格
                      GetCurrentFoundationSbFee(_row.Index,ref TempPrice,ref TempSbPrice,ref TempInstPrice);
                      // The sea management-utensil fee takes TempSbPrice alone.
                      double _totalAmount=FD_GetGLYJGZfee_Sea(TempSbPrice);
                      endPrice="Update dbo.ProjTable Set Price={0},total={0}*amount/(100*{2}) where sortid=5 and  treeid= {1}";
                      endPrice=string.Format(endPrice,_totalAmount,_row[TheGrid.ColFixed+PrjStepGysCols.colTreeID].ToString(),PriceBase);
                      TheModule.ExecuteNonQuery(CommandType.Text,endPrice);
                      _grid[_row.Index,colPrice]=_totalAmount;
                      continue;
                  }

                  if(strMemo.IndexOf("{(海上)工器具及家具购置费}")>=0)	//{(海上)工器具及家具购置费}
                  {
                      double TempPrice=0,TempSbPrice=0,TempInstPrice=0;
                      string endPrice;
                      //插入价格
                      GetCurrentFoundationSbFee(_row.Index,ref TempPrice,ref TempSbPrice,ref TempInstPrice);
                      // The sea tool-and-furniture fee also takes TempSbPrice alone, unlike its
                      // land counterpart, which takes TempPrice.
                      double _totalAmount=FD_GetSCJJGZfee_Sea(TempSbPrice);
                      endPrice="Update dbo.ProjTable Set Price={0},total={0}*amount/(100*{2}) where sortid=5 and  treeid= {1}";
                      endPrice=string.Format(endPrice,_totalAmount,_row[TheGrid.ColFixed+PrjStepGysCols.colTreeID].ToString(),PriceBase);
                      TheModule.ExecuteNonQuery(CommandType.Text,endPrice);
                      _grid[_row.Index,colPrice]=_totalAmount;
                      continue;
                  }
                
              
              }
          }
          else
          {
              // Forms other than type 4 test this else-if chain first. Its base adds the
              // project-wide SbFee and FoundationSetupFee from m_PrjStepConstructAndMove to the
              // row's own TempPrice+TempSbPrice.
              if(strMemo.IndexOf("{项目技术经济评估审查费}")>=0)
              {
                  double TempPrice=0,TempSbPrice=0,TempInstPrice=0;
                  string endPrice;
                  //插入价格
                  GetCurrentFoundationSbFee(_row.Index,ref TempPrice,ref TempSbPrice,ref TempInstPrice);
                  // The update targets descendants rather than the row itself: records whose tree
                  // code starts with this row's code but differs from it. With code 0102, rows
                  // 010201 and 010299 are updated and 0102 is not. The grid is not written in this
                  // branch.
                  endPrice="Update dbo.ProjTable Set Price={0},total={0}*amount/(100*{2}) where sortid=5 and left(treecode,len('{1}'))='{1}' and treecode<>'{1}'";
                  // Single quotes in the tree code are doubled so that the code stays one SQL
                  // string literal.
                  endPrice=string.Format(endPrice,GetItemCheckFee(TempPrice+TempSbPrice+TheModule.m_PrjStepConstructAndMove.SbFee+TheModule.m_PrjStepConstructAndMove.FoundationSetupFee),_row[TheGrid.ColFixed+PrjStepGysCols.colTreeCode].ToString().Replace("'","''"),PriceBase);
                  TheModule.ExecuteNonQuery(CommandType.Text,endPrice);
              }
              else if(strMemo.IndexOf("{项目验收费}")>=0)
              {
                // RationSortID 200 selects GetItemCheckFee_New, and any other value selects
                // GetItemCheckFee. Both use the same four-part base and the same descendant
                // update.
                if(TheModule.m_PrjProperty.RationSortID==200)
                {
                    double TempPrice=0,TempSbPrice=0,TempInstPrice=0;
                    string endPrice;
                    //插入价格
                    GetCurrentFoundationSbFee(_row.Index,ref TempPrice,ref TempSbPrice,ref TempInstPrice);
                    endPrice="Update dbo.ProjTable Set Price={0},total={0}*amount/(100*{2}) where sortid=5 and left(treecode,len('{1}'))='{1}' and treecode<>'{1}'";
                    endPrice=string.Format(endPrice,GetItemCheckFee_New(TempPrice+TempSbPrice+TheModule.m_PrjStepConstructAndMove.SbFee+TheModule.m_PrjStepConstructAndMove.FoundationSetupFee),_row[TheGrid.ColFixed+PrjStepGysCols.colTreeCode].ToString().Replace("'","''"),PriceBase);
                    TheModule.ExecuteNonQuery(CommandType.Text,endPrice);
                }
                else
                {

                    double TempPrice=0,TempSbPrice=0,TempInstPrice=0;
                    string endPrice;
                    //插入价格
                    GetCurrentFoundationSbFee(_row.Index,ref TempPrice,ref TempSbPrice,ref TempInstPrice);
                    endPrice="Update dbo.ProjTable Set Price={0},total={0}*amount/(100*{2}) where sortid=5 and left(treecode,len('{1}'))='{1}' and treecode<>'{1}'";
                    endPrice=string.Format(endPrice,GetItemCheckFee(TempPrice+TempSbPrice+TheModule.m_PrjStepConstructAndMove.SbFee+TheModule.m_PrjStepConstructAndMove.FoundationSetupFee),_row[TheGrid.ColFixed+PrjStepGysCols.colTreeCode].ToString().Replace("'","''"),PriceBase);
                    TheModule.ExecuteNonQuery(CommandType.Text,endPrice);
                }
              }
              else if(strMemo.IndexOf("{水电工程质量检测费}")>=0)
              {

                  // The quality-inspection fee uses the four-part base, but it updates only this
                  // row's own sortid 5 record and also sets the grid price.
                  double TempPrice=0,TempSbPrice=0,TempInstPrice=0;
                  string endPrice;
                  //插入价格
                  GetCurrentFoundationSbFee(_row.Index,ref TempPrice,ref TempSbPrice,ref TempInstPrice);
                  double _totalAmount=GetZLCheckFee_New(TempPrice+TempSbPrice+TheModule.m_PrjStepConstructAndMove.SbFee+TheModule.m_PrjStepConstructAndMove.FoundationSetupFee);
                  endPrice="Update dbo.ProjTable Set Price={0},total={0}*amount/(100*{2}) where sortid=5 and  treeid= {1}";
                  endPrice=string.Format(endPrice,_totalAmount,_row[TheGrid.ColFixed+PrjStepGysCols.colTreeID].ToString(),PriceBase);
                  TheModule.ExecuteNonQuery(CommandType.Text,endPrice);
                  _grid[_row.Index,colPrice]=_totalAmount;
              }
              else if(strMemo.IndexOf("{水电工程定额标准编制管理费}")>=0)
              {
                  double TempPrice=0,TempSbPrice=0,TempInstPrice=0;
                  string endPrice;
                  //插入价格
                  GetCurrentFoundationSbFee(_row.Index,ref TempPrice,ref TempSbPrice,ref TempInstPrice);
                  // GetRationFee_New uses the four-part base and updates by TreeID, like the
                  // quality-inspection branch.
                  double _totalAmount=GetRationFee_New(TempPrice+TempSbPrice+TheModule.m_PrjStepConstructAndMove.SbFee+TheModule.m_PrjStepConstructAndMove.FoundationSetupFee);
                  endPrice="Update dbo.ProjTable Set Price={0},total={0}*amount/(100*{2}) where sortid=5 and  treeid= {1}";
                  endPrice=string.Format(endPrice,_totalAmount,_row[TheGrid.ColFixed+PrjStepGysCols.colTreeID].ToString(),PriceBase);
                  TheModule.ExecuteNonQuery(CommandType.Text,endPrice);
                  _grid[_row.Index,colPrice]=_totalAmount;
              }
              else if(strMemo.IndexOf("{项目验收费第1号修改}")>=0)
              {

                  // The earlier {项目验收费} test does not catch {项目验收费第1号修改}, because its closing
                  // brace comes later, so such a row reaches this branch. This placeholder always
                  // uses GetItemCheckFee_New, whatever the RationSortID.
                  double TempPrice=0,TempSbPrice=0,TempInstPrice=0;
                  string endPrice;
                  //插入价格
                  GetCurrentFoundationSbFee(_row.Index,ref TempPrice,ref TempSbPrice,ref TempInstPrice);
                  endPrice="Update dbo.ProjTable Set Price={0},total={0}*amount/(100*{2}) where sortid=5 and left(treecode,len('{1}'))='{1}' and treecode<>'{1}'";
                  endPrice=string.Format(endPrice,GetItemCheckFee_New(TempPrice+TempSbPrice+TheModule.m_PrjStepConstructAndMove.SbFee+TheModule.m_PrjStepConstructAndMove.FoundationSetupFee),_row[TheGrid.ColFixed+PrjStepGysCols.colTreeCode].ToString().Replace("'","''"),PriceBase);
                  TheModule.ExecuteNonQuery(CommandType.Text,endPrice);

              }
              else
              {
                  // The remaining placeholders are tested one after another, each ending in
                  // continue. The select-based branches compute values without writing to the
                  // database. The query returns price = fee/amount*100, or 0 when amount is 0, and
                  // total = fee/PriceBase, both taken from this row's sortid 5 record, and both go
                  // into the grid.
                  if(strMemo.IndexOf("{建设管理费}")>=0)
                  {
                      double TempPrice=0,TempSbPrice=0,TempInstPrice=0;
                      string endPrice;
                      //插入价格
                      GetCurrentFoundationSbFee(_row.Index,ref TempPrice,ref TempSbPrice,ref TempInstPrice);
                      endPrice="select    case amount when 0 then 0 else {0}/amount *100 end as price,  {0}/{2} as total from ProjTable where sortid=5 and TreeID= {1}";
                      endPrice=string.Format(endPrice,GetJSGLFee(TempSbPrice),_row[TheGrid.ColFixed+PrjStepGysCols.colTreeID],PriceBase);
                      
                      // Rows[0] needs the query to return a row. A TreeID with no sortid 5 record
                      // makes this line throw.
                      DataTable _table=TheModule.ExecuteDataset(CommandType.Text,endPrice).Tables[0];
                      _grid[_row.Index,colPrice]=_table.Rows[0]["price"];
                      _grid[_row.Index,colTotal]=_table.Rows[0]["total"];
                      continue;
                  }
                  // The suffixed placeholders differ from {建设管理费} before the closing brace, so the
                  // plain test above never matches them. Each variant uses its own calculator on
                  // TempSbPrice.
                  if(strMemo.IndexOf("{建设管理费(枢纽)}")>=0)
                  {
                      double TempPrice=0,TempSbPrice=0,TempInstPrice=0;
                      string endPrice;
                      //插入价格
                      GetCurrentFoundationSbFee(_row.Index,ref TempPrice,ref TempSbPrice,ref TempInstPrice);
                      endPrice="select    case amount when 0 then 0 else {0}/amount *100 end as price,  {0}/{2} as total from ProjTable where sortid=5 and TreeID= {1}";
                      endPrice=string.Format(endPrice,GetJSGLFeeSN(TempSbPrice),_row[TheGrid.ColFixed+PrjStepGysCols.colTreeID],PriceBase);
                      
                      DataTable _table=TheModule.ExecuteDataset(CommandType.Text,endPrice).Tables[0];
                      _grid[_row.Index,colPrice]=_table.Rows[0]["price"];
                      _grid[_row.Index,colTotal]=_table.Rows[0]["total"];
                      continue;
                  }
                  // Same select pattern, with GetJSGLFeeYS applied to TempSbPrice.
                  if(strMemo.IndexOf("{建设管理费(引水)}")>=0)
                  {
                      double TempPrice=0,TempSbPrice=0,TempInstPrice=0;
                      string endPrice;
                      //插入价格
                      GetCurrentFoundationSbFee(_row.Index,ref TempPrice,ref TempSbPrice,ref TempInstPrice);
                      endPrice="select    case amount when 0 then 0 else {0}/amount *100 end as price,  {0}/{2} as total from ProjTable where sortid=5 and TreeID= {1}";
                      endPrice=string.Format(endPrice,GetJSGLFeeYS(TempSbPrice),_row[TheGrid.ColFixed+PrjStepGysCols.colTreeID],PriceBase);
                      
                      DataTable _table=TheModule.ExecuteDataset(CommandType.Text,endPrice).Tables[0];
                      _grid[_row.Index,colPrice]=_table.Rows[0]["price"];
                      _grid[_row.Index,colTotal]=_table.Rows[0]["total"];
                      continue;
                  }
                  // Same select pattern, with GetJSGLFeeHD applied to TempSbPrice.
                  if(strMemo.IndexOf("{建设管理费(河道)}")>=0)
                  {
                      double TempPrice=0,TempSbPrice=0,TempInstPrice=0;
                      string endPrice;
                      //插入价格
                      GetCurrentFoundationSbFee(_row.Index,ref TempPrice,ref TempSbPrice,ref TempInstPrice);
                      endPrice="select    case amount when 0 then 0 else {0}/amount *100 end as price,  {0}/{2} as total from ProjTable where sortid=5 and TreeID= {1}";
                      endPrice=string.Format(endPrice,GetJSGLFeeHD(TempSbPrice),_row[TheGrid.ColFixed+PrjStepGysCols.colTreeID],PriceBase);
                      
                      DataTable _table=TheModule.ExecuteDataset(CommandType.Text,endPrice).Tables[0];
                      _grid[_row.Index,colPrice]=_table.Rows[0]["price"];
                      _grid[_row.Index,colTotal]=_table.Rows[0]["total"];
                      continue;
                  }

                  // The goods-tender fee uses TempPrice as its base.
                  if(strMemo.IndexOf("{货物招标代理费}")>=0)
                  {
                      double TempPrice=0,TempSbPrice=0,TempInstPrice=0;
                      string endPrice;
                      //插入价格
                      GetCurrentFoundationSbFee(_row.Index,ref TempPrice,ref TempSbPrice,ref TempInstPrice);
                      endPrice="select    case amount when 0 then 0 else {0}/amount *100 end as price,  {0}/{2} as total from ProjTable where sortid=5 and TreeID= {1}";
                      endPrice=string.Format(endPrice,GetSBGetBBFee(TempPrice),_row[TheGrid.ColFixed+PrjStepGysCols.colTreeID],PriceBase);
                      
                      DataTable _table=TheModule.ExecuteDataset(CommandType.Text,endPrice).Tables[0];
                      _grid[_row.Index,colPrice]=_table.Rows[0]["price"];
                      _grid[_row.Index,colTotal]=_table.Rows[0]["total"];
                      continue;
                  }
                  if(strMemo.IndexOf("{服务招标代理费}")>=0)
                  {
                      // This base does not come from GetCurrentFoundationSbFee. It is the project
                      // properties ItemDesignFee plus ItemJLFee, turned into text and parsed back,
                      // so the sum must format as a number that double.Parse accepts.
                      double TempPrice=double.Parse((TheModule.m_PrjProperty.ItemDesignFee+TheModule.m_PrjProperty.ItemJLFee).ToString());
                      string endPrice;
                      //插入价格
                      endPrice="select    case amount when 0 then 0 else {0}/amount *100 end as price,  {0}/{2} as total from ProjTable where sortid=5 and TreeID= {1}";
                      endPrice=string.Format(endPrice,GetServiceGetBBFee(TempPrice),_row[TheGrid.ColFixed+PrjStepGysCols.colTreeID],PriceBase);
                      
                      DataTable _table=TheModule.ExecuteDataset(CommandType.Text,endPrice).Tables[0];
                      _grid[_row.Index,colPrice]=_table.Rows[0]["price"];
                      _grid[_row.Index,colTotal]=_table.Rows[0]["total"];
                      continue;
                  }
                  if(strMemo.IndexOf("{工程招标代理费}")>=0)
                  {
                      // The engineering-tender fee uses TempSbPrice as its base.
                      double TempPrice=0,TempSbPrice=0,TempInstPrice=0;
                      string endPrice;
                      //插入价格
                      GetCurrentFoundationSbFee(_row.Index,ref TempPrice,ref TempSbPrice,ref TempInstPrice);
                      endPrice="select    case amount when 0 then 0 else {0}/amount *100 end as price,  {0}/{2} as total from ProjTable where sortid=5 and TreeID= {1}";
                      endPrice=string.Format(endPrice,GetEngineerGetBBFee(TempSbPrice),_row[TheGrid.ColFixed+PrjStepGysCols.colTreeID],PriceBase);
                     
                      DataTable _table=TheModule.ExecuteDataset(CommandType.Text,endPrice).Tables[0];
                      _grid[_row.Index,colPrice]=_table.Rows[0]["price"];
                      _grid[_row.Index,colTotal]=_table.Rows[0]["total"];
                      continue;
                  }

                  if(strMemo.IndexOf("{经济技术咨询费建安}")>=0)
                  {
                      // The construction-and-installation consulting fee takes TempSbPrice.
                      double TempPrice=0,TempSbPrice=0,TempInstPrice=0;
                      string endPrice;
                      //插入价格
                      GetCurrentFoundationSbFee(_row.Index,ref TempPrice,ref TempSbPrice,ref TempInstPrice);
                      endPrice="select case amount when 0 then 0 else {0}/amount *100 end as price,  {0}/{2} as total from ProjTable where sortid=5 and TreeID= {1}";
                      endPrice=string.Format(endPrice,GetJJFWJAFee(TempSbPrice),_row[TheGrid.ColFixed+PrjStepGysCols.colTreeID],PriceBase);
                      
                      DataTable _table=TheModule.ExecuteDataset(CommandType.Text,endPrice).Tables[0];
                      _grid[_row.Index,colPrice]=_table.Rows[0]["price"];
                      _grid[_row.Index,colTotal]=_table.Rows[0]["total"];
                      continue;
                  }

                  if(strMemo.IndexOf("{经济技术咨询费设备}")>=0)
                  {
                      // The equipment consulting fee takes TempPrice.
                      double TempPrice=0,TempSbPrice=0,TempInstPrice=0;
                      string endPrice;
                      //插入价格
                      GetCurrentFoundationSbFee(_row.Index,ref TempPrice,ref TempSbPrice,ref TempInstPrice);
                      endPrice="select case amount when 0 then 0 else {0}/amount *100 end as price,  {0}/{2} as total from ProjTable where sortid=5 and TreeID= {1}";
                      endPrice=string.Format(endPrice,GetJJFWSBFee(TempPrice),_row[TheGrid.ColFixed+PrjStepGysCols.colTreeID],PriceBase);
                      
                      DataTable _table=TheModule.ExecuteDataset(CommandType.Text,endPrice).Tables[0];
                      _grid[_row.Index,colPrice]=_table.Rows[0]["price"];
                      _grid[_row.Index,colTotal]=_table.Rows[0]["total"];
                      continue;
                  }

                  //勘察设计费
                  if(strMemo.IndexOf("{勘察设计费计算}")>=0)
                  {
                      // The survey and design fee is computed by SQL scripts from the Resource
                      // table rather than by a C# calculator.
                      double TempPrice=0,TempSbPrice=0,TempInstPrice=0;
                      GetCurrentFoundationSbFee(_row.Index,ref TempPrice,ref TempSbPrice,ref TempInstPrice);

                      // Three inputs come from the same TempPrice+TempSbPrice base: the two
                      // base-fee variants, selected by the boolean, and GetItemPreFee.
                      double SJGCKCSJFBaseFee=GetItemMeasurementDesignBaseFee(TempPrice+TempSbPrice,true);
                      double SBMakeBaseFee=GetItemMeasurementDesignBaseFee(TempPrice+TempSbPrice,false);
                      double PreFeeTemp=GetItemPreFee(TempPrice+TempSbPrice);
                        
                      //重新生成存储过程，过程中incert了*from tempFlex，为防止原有temp中残留同名列，先drop
                      TheModule.ExecuteNonQuery(CommandType.Text,VbLibrary.Resource.Items["Gs_CreateMesureAnDesign"]); //drop 勘察设计费临时表                        

                      //生成v38 执行存储过程  
                      string ComputMandDSql=string.Format(VbLibrary.Resource.Items["Gs_ComputeMesureAnDesign"],SJGCKCSJFBaseFee,SBMakeBaseFee,PreFeeTemp);
                      // Line breaks in the formatted script become spaces before it runs. The
                      // creation script above must run first, because this one works on what that
                      // script builds.
                      TheModule.ExecuteNonQuery(CommandType.Text, ComputMandDSql.Replace("\r\n"," "));

                      //取计算后得到的v38值
                      string MandDsql="select top 1 V38 from MesureAndDesignFee";
                      // The result is the V38 column of the first MesureAndDesignFee row. Rows[0]
                      // needs the compute step to leave at least one row.
                      DataTable MandDTemp=TheModule.ExecuteDataset(CommandType.Text,MandDsql).Tables[0];  //获得结果
                      double MandDValue=CommonCSharp.Function.ToDouble(MandDTemp.Rows[0][0],0,false)/1;                      
                      // Calculation base and amount both hold V38*10000 with a price of 1. The
                      // total is V38*10000 (yuan) when PriceBase is 1, and V38 itself otherwise.
                      _grid[_row.Index,colCalBase]=MandDValue*10000;
                      _grid[_row.Index,colAmount]=MandDValue*10000;
                      _grid[_row.Index,colPrice]=1;
                      // If V38 is 12.5, the calculation base and the amount become 125000 and the
                      // price becomes 1. The total is 125000 when PriceBase is 1, and 12.5
                      // otherwise.
                      if(PriceBase==1)
                        _grid[_row.Index,colTotal]=MandDValue*10000;
                      else
                        _grid[_row.Index,colTotal]=MandDValue*1;
                      // The fee columns are already set in the grid, and no database update
                      // follows for this row.
                      continue;
                  }

                  if(strMemo.IndexOf("{交通工具购置费}")>=0)
                  {

                      double TempPrice=0;
                      // The base is the field FoundationSetupFee_First, not this row's own
                      // amounts.
                      TempPrice=FoundationSetupFee_First;                     //20100622

                      // This query reads the sortid 2 record, not sortid 5. The price is a ratio
                      // times 100, and the total is the base ({3}) divided by PriceBase.
                      string endPrice="select case amount when 0 then 0 else {0} *100 end as price,  {3}/{2} as total from ProjTable where sortid=2 and TreeID= {1}";
                      double tempPriceD=0;
                      // The ratio is computed only for a positive base, and anything else gives 0.
                      // For example, a base of 2,000,000 and a fee of 10,000 give a ratio of
                      // 0.005, a price of 0.5 when amount is non-zero, and a total of
                      // 2,000,000/PriceBase.
                      if(TempPrice>0)
                        tempPriceD=GetJTGJFee(TempPrice)/TempPrice; else
                        tempPriceD=0;
                      endPrice=string.Format(endPrice,tempPriceD,_row[TheGrid.ColFixed+PrjStepGysCols.colTreeID],PriceBase,TempPrice);
                      DataTable _table=TheModule.ExecuteDataset(CommandType.Text,endPrice).Tables[0];
                      _grid[_row.Index,colPrice]=_table.Rows[0]["price"];
                      _grid[_row.Index,colTotal]=_table.Rows[0]["total"];
                      continue;
                  }

                  //材料化差
                  if(strMemo.IndexOf("{建筑工程材料价差及税金}")>=0)
                  {
                      double TempPrice=0;
                      // The price comes straight from GetAllPriceDiff(1), without
                      // GetCurrentFoundationSbFee. It is stored and shown as the row price.
                      TempPrice=GetAllPriceDiff(1);
                      string endPrice="Update dbo.ProjTable Set Price={0},total={0}*amount/(100*{2}) where sortid=5 and treeid={1}";
                      endPrice=string.Format(endPrice,TempPrice,_row[TheGrid.ColFixed+PrjStepGysCols.colTreeID],PriceBase);
                      TheModule.ExecuteNonQuery(CommandType.Text,endPrice);
                      _grid[_row.Index,colPrice]=TempPrice;
                      continue;
                  }
                  //材料化差
                  if(strMemo.IndexOf("{临时工程材料价差及税金}")>=0)
                  {
                      double TempPrice=0;
                      // Same as above, with argument 4. This is the last test, so no continue is
                      // needed.
                      TempPrice=GetAllPriceDiff(4);
                      string endPrice="Update dbo.ProjTable Set Price={0},total={0}*amount/(100*{2}) where sortid=5 and treeid={1} ";
                      endPrice=string.Format(endPrice,TempPrice,_row[TheGrid.ColFixed+PrjStepGysCols.colTreeID],PriceBase);
                      TheModule.ExecuteNonQuery(CommandType.Text,endPrice);
                      _grid[_row.Index,colPrice]=TempPrice;
                  }           
              }
          }
        }
        // The second pass starts only after every fee row above has its price. Totals here
        // therefore use the new prices.
        for(int i=0;i<_rows.Count;i++)
        {
             Row _row=((C1.Win.C1FlexGrid.Node)_rows[i]).Row;
             // A row with a non-constant amount gets its amount from AggrateNotConstRow. A
             // constant one copies its calculation base into the amount.
             bool isConstAmount=IsConstAmount(_row);
             bool CalcuteTotalPrice=true;
             // The order of these tests is the row's priority: sum, then parent (a row with
             // children), then drive fee, select price, hand-entered installation price, and
             // finally a plain leaf. A row that is both a sum and a parent goes only to
             // AggrateSumRow.
             if(Issum(_row))
               AggrateSumRow(_row,dResult);
             else if(!IshaveNoSon(_row))
               AggrateNotLeafRow(_row,dResult);
             else if(IsDriveFee(_row))
             {
               if(!isConstAmount)
                 AggrateNotConstRow(_row);
               else
                 _grid[_row.Index,colAmount]=CommonCSharp.Function.Multi(_row[colCalBase],(double)1);

               // The accumulators passed here hold only the rows earlier in the list, because this
               // row's own contribution is added after the branch. Reordering _rows changes what
               // the helper sees.
               AggrateDriveFeeRow(_row,ref dDriveHandPrice,ref dInstallHandPrice);
               // Drive-fee rows skip CalcuteRowSel.
               CalcuteTotalPrice=false;
             }
             else if(IshaveSelectprice(_row))
             {
               if(!isConstAmount)
                 AggrateNotConstRow(_row);
               else
                 _grid[_row.Index,colAmount]=CommonCSharp.Function.Multi(_row[colCalBase],(double)1);
               // Select-price rows use the same installation helper as hand-priced rows, with the
               // same accumulators.
               AggrateInstFeeRow(_row,ref dDriveHandPrice,ref dInstallHandPrice);
               CalcuteTotalPrice=false;
             }
             else if(IsInstPriceByHand(_row))
             {
               if(!isConstAmount)
                 AggrateNotConstRow(_row);
               else
                 _grid[_row.Index,colAmount]=CommonCSharp.Function.Multi(_row[colCalBase],(double)1);
               AggrateInstFeeRow(_row,ref dDriveHandPrice,ref dInstallHandPrice);
               CalcuteTotalPrice=false;
             }
             else
             {
               if(!isConstAmount)
                 AggrateNotConstRow(_row);
               else
                 _grid[_row.Index,colAmount]=CommonCSharp.Function.Multi(_row[colCalBase],(double)1);
             }
             // CalcuteRowSel runs for sum rows, parent rows and plain leaves. It does not run for
             // the three hand-price kinds.
             if(CalcuteTotalPrice)
               CalcuteRowSel(_row);
             // The totals are read after all the row updates above, so they include this pass's
             // changes.
             double dTemp0=CommonCSharp.Function.Multi(_row[colTotal],(double)1);
             double dTemp1=CommonCSharp.Function.Multi(_row[colFixTotal],(double)1);
             //确保价格没问题
             dTemp0=FormatDouble(dTemp0);
             dTemp1=FormatDouble(dTemp1);
             // The fixed total goes to element 0 and the total to element 1. Sum and parent rows
             // are added here too.
             dResult[0]+=dTemp1;
             dResult[1]+=dTemp0;
						 // For a row with fixed total 300 and total 500, both accumulators gain
						 // 300. The install accumulator then loses it again, so it is unchanged.
						 // With total 0, the install accumulator keeps the 300.
						 dDriveHandPrice+=dTemp1;
             dInstallHandPrice+=dTemp1;
						 if(dTemp0>0&&dTemp1>0)
						 {
						   dInstallHandPrice-=dTemp1;
						 }
             // Sum rows leave the drive accumulator unchanged, because the 300 added above is
             // taken off again here.
             if(Issum(_row))
              dDriveHandPrice-=dTemp1;
        }
        // The array holds the sums over all rows in _rows, plus any changes the helpers made to
        // it.
        return dResult;

			}
    }
}
