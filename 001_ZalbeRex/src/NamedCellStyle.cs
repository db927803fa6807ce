/*
 * Holds a C1FlexGrid cell style next to a private hashtable.
 */
using System.Windows.Forms;
using System.Collections;

namespace ZalbeRex
{
public class NamedCellStyle
{
	/// <summary>
	/// Null until a caller assigns a style.
	/// </summary>
	public C1.Win.C1FlexGrid.CellStyle CellStyle = null;
	private Hashtable _CellStyles = new Hashtable();

};

}
