/*
 * Holds four public integer column indexes, each initialised to -1.
 */
using ZalbeRex.Function;

namespace ZalbeRex
{
	public class ColIdexs
	{
		public int ID=-1;

        public int TreeCode=-1;
		public int Formual=-1;
		public int Result=-1;

		public ColIdexs()
		{
		}
	}
}
