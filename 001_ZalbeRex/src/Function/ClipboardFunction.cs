/*
 * Holds one process-wide clipboard in static fields: the source module (plain or foundation), a
 * format tag, an object-type tag and the copied data. Copy(BaseGrid) fills these from a grid's
 * data access. It turns off the paste command on every grid of the source module, then enables it
 * on the copying grid. Paste hands the data only to a grid whose format tag and module match and
 * whose type tag is DataSet. The module overloads of Copy overwrite the fields directly and leave
 * paste commands alone.
 */
using System;
using System.Data;
using ZalbeRex.Static;
namespace ZalbeRex.Function
{
	public class ClipboardFunction
	{
		/// <summary>
		/// Identifies the source together with TheModuleFoundation; Paste compares against
		/// whichever of the two the target grid uses.
		/// </summary>
		public static PrjModule TheModule = null;
		public static PrjModuleFoundation TheModuleFoundation = null;
		public static ZalbeRex.Static.ClipBoardFormatEnum TheClipFormat = ZalbeRex.Static.ClipBoardFormatEnum.None;
		public static ZalbeRex.Static.ClipBoardObjectTypeEnum TheTypeFormat = ZalbeRex.Static.ClipBoardObjectTypeEnum.DataSet;
		public static object TheData = null;

		public static void Copy(PrjModule module, ZalbeRex.Static.ClipBoardFormatEnum cFormat, ZalbeRex.Static.ClipBoardObjectTypeEnum tFormat, object data)
		{
			TheModule = module;
			TheClipFormat = cFormat;
			TheTypeFormat = tFormat;
			TheData = data;
		}

		public static void Copy(PrjModuleFoundation module, ZalbeRex.Static.ClipBoardFormatEnum cFormat, ZalbeRex.Static.ClipBoardObjectTypeEnum tFormat, object data)
		{
			TheModuleFoundation = module;
			TheClipFormat = cFormat;
			TheTypeFormat = tFormat;
			TheData = data;
		}

		public static void Copy(BaseGrid grid)
		{
			if (!grid.IsSelectionValid())
				return;
			//获得数据
			TheClipFormat = grid.TheClipFormatFormatEnum;
			// Only one of the two module fields is set here; the other is cleared so it keeps
			// nothing from an earlier copy.
			if (grid.PrjDataAccess.TheModule == null)
			{
				TheModule = null;
				TheModuleFoundation = grid.PrjDataAccess.TheModuleFoundation;
			}
			else
			{
				TheModuleFoundation = null;
				TheModule = grid.PrjDataAccess.TheModule;
			}

			TheTypeFormat = ClipBoardObjectTypeEnum.DataSet;
			// Cleared first so CopyTo, which receives it by ref, starts from null.
			TheData = null;
			// Runs after the module fields are set, so it disables paste on the grids of the newly
			// copied module; the next lines then re-enable it for the source grid alone.
			DisableAllPasteCommand();

			grid.PrjDataAccess.CopyTo(ref TheData);
			grid.UIElement.COMM_PASTE.Enabled = true;
		}

		public static void Paste(BaseGrid grid)
		{
			// Each guard returns silently; the cast is reached only with a matching format,
			// non-null data, the same module and a DataSet type tag.
			if (grid.TheClipFormatFormatEnum != TheClipFormat)
				return;
			if (TheData == null)
				return;
			if (grid.PrjDataAccess.TheModule != null)
			{
				if (!grid.PrjDataAccess.TheModule.Equals(TheModule))
					return;
			}
			else
				if (!grid.PrjDataAccess.TheModuleFoundation.Equals(TheModuleFoundation))
					return;

			if (!TheTypeFormat.Equals(ClipBoardObjectTypeEnum.DataSet))
				return;

			grid.PrjDataAccess.PasteFrom((DataSet)TheData);
		}

		private static void DisableAllPasteCommand()
		{
			if (TheModule == null)
			{
				if (TheModuleFoundation == null)
					return;
				foreach (PrjDataAccess data in TheModuleFoundation.TheDataAccessList)
				{
					// The empty catch skips a grid whose UI lookup throws, so one broken grid does
					// not stop the others from being disabled.
					try
					{
						data.TheGrid.UIElement.COMM_PASTE.Enabled = false;
					}
					catch (Exception)
					{

					}
				}
				return;
			}
			if (TheModule == null)
				return;
			foreach (PrjDataAccess data in TheModule.TheDataAccessList)
			{
				try
				{
					data.TheGrid.UIElement.COMM_PASTE.Enabled = false;
				}
				catch (Exception)
				{

				}
			}
		}
	}
}
