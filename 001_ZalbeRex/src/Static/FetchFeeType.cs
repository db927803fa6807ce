/*
 * Defines integer codes for fee types, ration display kinds, fee classes, equipment kinds,
 * constant kinds, quantity operations and column positions. FetchFeeType reuses the GljType values
 * for labour, material, machine and intermediate price, and adds codes of its own. Its properties
 * build dictionaries from these codes to display names: two of them build once and cache, and
 * GljTypeAllMaskDic gives a filtered copy on each read.
 */
using System;
using System.Collections;
using System.Collections.Specialized;

namespace ZalbeRex.Static
{
	/// <summary>
	///  单价分析费用类型，包括定额、材料等类型
	/// </summary>
	public  class FetchFeeType
	{
		public static readonly int Manual	    = GljType.Manual;
		public static readonly int Material		= GljType.Meterial ;
		public static readonly int Machine	    = GljType.Machine ;
        /// <summary>
        /// The codes not taken from GljType are all powers of two, from 8 to 256.
        /// </summary>
        public static readonly int NotFeeMaterial = 8;
		public static readonly int SemiPrice	= GljType.Semi ;
		public static readonly int OtherFee	    = 32 ;
		public static readonly int OtherItem	= 64 ;
		public static readonly int OtherConstantFees	= 128 ;

        public static readonly int GysMulity   = 256;///规范中定义为8，但已被占用，暂时用256

		private static Hashtable _GljTypeMaskDic= null;
		private static IDictionary  _EditDic    = null;
		//获取部分的费用类型字典
		static public Hashtable GljTypeMaskDic
		{
			get
			{
				// Built on first read and reused afterwards; Hashtable enumeration order is not
				// defined, so callers cannot rely on key order.
				if( _GljTypeMaskDic != null) return _GljTypeMaskDic;
				
				_GljTypeMaskDic   = new Hashtable();
				_GljTypeMaskDic[FetchFeeType.Manual]	        = "人工";
				_GljTypeMaskDic[FetchFeeType.Material] 	        = "材料";
				_GljTypeMaskDic[FetchFeeType.Machine]	        = "机械";
                _GljTypeMaskDic[FetchFeeType.NotFeeMaterial]    = "未计价装置性材料";
				_GljTypeMaskDic[FetchFeeType.SemiPrice]	        = "中间单价";
				_GljTypeMaskDic[FetchFeeType.OtherFee]	        = "其他费用";
				_GljTypeMaskDic[FetchFeeType.OtherItem]	        = "其他项(半成品)";
              _GljTypeMaskDic[GljType.BaseRation]     = "基础定额";
                _GljTypeMaskDic[GljType.Assort]         = "配合比";
              _GljTypeMaskDic[GljType.Append]         = "补充定额";
                _GljTypeMaskDic[GljType.SubPrice]       = "子单价";
                _GljTypeMaskDic[FetchFeeType.OtherConstantFees] = "其他常数费用";
                _GljTypeMaskDic[FetchFeeType.GysMulity]         = "估算扩大";
                
				return _GljTypeMaskDic; 
			}
	}

		static public IDictionary GljTypeAllMaskDic
		{
			get 
			{
				IDictionary allDic = new ListDictionary();
				foreach(object o in GljTypeMaskDic.Keys)
				{
					// Each read builds a new ListDictionary from the cached table, leaving out
					// keys equal to SubPrice, Append and BaseRation; Equals on a boxed int matches
					// by value.
					if(GljType.SubPrice.Equals(o) || GljType.Append.Equals(o) || GljType.BaseRation.Equals(o)) continue; //去掉子单价及定额
					allDic.Add(o,GljTypeMaskDic[o]);
				}
				return allDic;
			}
		}

		//获取材料可修改部分的类型字典
		static public IDictionary GljTypeMaterialMaskDic
		{
			get{
				// Shares _EditDic with EditDic and builds the same three entries. Whichever
				// property is read first creates the one dictionary that both return, and a change
				// made through either is seen by both.
				if( _EditDic != null) return _EditDic;
				
				_EditDic   	                                                = new ListDictionary();
				_EditDic.Add(FetchFeeType.Material, 		        "材料");
                _EditDic.Add(FetchFeeType.NotFeeMaterial,           "未计价装置性材料");
                _EditDic.Add(FetchFeeType.OtherConstantFees,        "其他常数费用");
				return _EditDic;
			}
		}
		static public IDictionary EditDic
		{
			get{
				if( _EditDic != null) return _EditDic;
				
				_EditDic   	                                                = new ListDictionary();
				_EditDic.Add(FetchFeeType.Material, 		        "材料");
                _EditDic.Add(FetchFeeType.NotFeeMaterial,           "未计价装置性材料");     
                _EditDic.Add(FetchFeeType.OtherConstantFees,        "其他常数费用");             
				return _EditDic;
			}
		}
	}

	/// <summary>
	///  定额显示分类 中定额的功效
	/// </summary>
	public  class GljType
	{
		/// <summary>
		/// These values are distinct powers of two, so they can be combined bitwise without
		/// overlap.
		/// </summary>
		public static readonly int Manual	= 1;
		public static readonly int Meterial	= 2 ;
		public static readonly int Machine	= 4 ;
		public static readonly int Semi		= 16;

		
        public static readonly int BaseRation = 128;
        public static readonly int Assort = 256;
        public static readonly int Append = 512;
        public static readonly int SubPrice = 1024;
       
	}

	/// <summary>
	///  电费系统的费用分类 04 规范
	/// </summary>
	public class DFS
	{
        public static readonly int DCal = 0;
        public static readonly int SCal = 2;
        /// <summary>
        /// 强迫启用间接费
        /// </summary>
        public static readonly int FCal = 3;

	}
    /// <summary>
    ///  设备类型
    /// </summary>
    public class DFSMachine
    {
        public static readonly int CYJ = 0;
        public static readonly int SB = 1;
        public static readonly int KYJ = 2;

    }

    /// <summary>
    /// 常数分类
    /// </summary>
    public class ConstnFormula
    {
        public static readonly int ConstFormula = 10;
        public static readonly int ConstAdjust = 20;
        public static readonly int ConstRation = 30;
    }
    /// <summary>
    /// 乘号方向
    /// </summary>
    public class ChangeSignEnum
    {
        public static readonly int Add = 0; //等价于数量变为数量本身
        public static readonly int Subtract = 1;
        public static readonly int Multiply = 2;
        public static readonly int Divide = 3;
        public static readonly int Replace = 4;
    }
    /// <summary>
    /// 列坐标
    /// </summary>
    public class ConsntCols
    {
        /// <summary>
        /// Zero-based column indexes for the sort, code, name and unit columns.
        /// </summary>
        public static readonly int ColSort = 0;
        public static readonly int ColGljCode = 1;
        public static readonly int ColName = 2;
        public static readonly int ColUnit = 3;

    }
}
