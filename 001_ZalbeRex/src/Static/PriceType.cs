/*
 * Represents a price category as a code plus a display name. The constructor is private, so
 * instances come only from the static properties. Each property read creates a new object, so two
 * reads compare unequal by reference, while DicMap caches one instance per code on first read.
 * ToString returns the name, which is what list controls such as the combo boxes filled in
 * TempFeeControl display.
 */
using System;
using System.Collections;
using System.Collections.Specialized;

namespace ZalbeRex.Static
{
	/// <summary>
	/// PriceType 的摘要说明。
	/// </summary>
	public class PriceType
	{	
		static public readonly int IntConstruct = 1;
		static public readonly int IntInsatll   = 2;
		static public readonly int IntSemi      = 4;
		static public readonly int IntSsl       = 8;
		/// <summary>
		/// int.MaxValue has all 31 low bits set, so a bitwise AND with it keeps each of the codes
		/// 1, 2, 4 and 8.
		/// </summary>
		static public readonly int IntAll       = int.MaxValue ;


        public int Type;
		private string TypeName;
		static private IDictionary _map=null;


		static public PriceType AllPrice	
		{
			get
			{
				return new PriceType(PriceType.IntAll,"全部工程单价");
			}
		}

        static public PriceType NonePrice
        {
            get
            {
                // Code 0 is not entered in DicMap, so looking it up there returns null.
                return new PriceType(0, "----------------");
            }
        }

        static public PriceType ConstructPrice
        {
            get
            {
                return new PriceType(PriceType.IntConstruct, "建筑工程单价");
            }			
        }
        static public PriceType InstallPrice
        {
            get
            {
                return new PriceType(PriceType.IntInsatll, "安装工程单价");
            }			
        }

        static public PriceType SemiPrice
        {
            get
            {
                return new PriceType(PriceType.IntSemi, "中间工程单价");
            }			
        }

        static public PriceType SslPrice
        {
            get
            {
                return new PriceType(PriceType.IntSsl, "砂石料工程单价");
            }			
        }

        static public IDictionary DicMap
        {

            get
            {
                if( _map   != null ) return _map;
                _map = new ListDictionary();
                // Filled once with every code except 0; later reads return these same instances.
                _map.Add(PriceType.IntAll        ,	PriceType.AllPrice);
                _map.Add(PriceType.IntConstruct	 , PriceType.ConstructPrice    );
 
                _map.Add(PriceType.IntInsatll    , PriceType.InstallPrice);  
                _map.Add(PriceType.IntSemi       , PriceType.SemiPrice    );  
                _map.Add(PriceType.IntSsl        , PriceType.SslPrice    ); 

                return _map;
            }
        }

        private PriceType( int _type,String _typeName )
		{
			Type      = _type ;
			TypeName  = _typeName;
		}
		public override string ToString()
		{
			return TypeName ;
		}
	}
}
