/*
 * Zero-based positions of the detail data columns; grid code adds ColFixed to them, and PasteFrom
 * uses them directly as DataRow indexes.
 */
namespace ZalbeRex.Foundation.PrjAssort
{
	/// <summary>
	/// Summary description for FPrjAssortDetailCols.
	/// </summary>
	public class FPrjAssortDetailCols
	{
		public static int ColGLjCode = 0;
		public static int ColDetailCode = 1 ;
		public static int ColName = 2 ;
		public static int ColUnit = 3 ;
		public static int ColAmount = 4 ;
		public FPrjAssortDetailCols()
		{
			
		}
	}
}
