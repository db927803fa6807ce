/*
 * Loads the program's toolbar and tree images from a file-based resource set and makes them
 * available in two ways: by name through the indexer on the shared Resource instance, and as one
 * ImageList whose order follows ImgName. The ImageList getter walks ImgName, looks up each trimmed
 * name through that indexer, turns icons into bitmaps and caches the finished list in _ImageList,
 * so each name is read from the resource set only on first access. An image's position in ImgName
 * is its index in the list, and the UIResourceIndex constants refer to these positions.
 */
using System;
using System.Resources;
using Microsoft.Win32;
using System.Drawing;
using System.Windows.Forms;

namespace UI
{
	public class UIResource
	{
		/// <summary>
		/// The constructor is private, so Resource is the only instance, and callers reach named
		/// resources through UIResource.Resource[name].
		/// </summary>
		private UIResource()
		{
		}

		public object this[string ItemName]
		{
			get
			{
				// Surrounding spaces are trimmed before lookup, so " PagePeopleMove " finds the
				// resource PagePeopleMove. A null name throws NullReferenceException from Trim.
				return m_ResourceManager.GetObject(ItemName.Trim());
			}
		}

		public static ImageList ImageList
		{
			get
			{
				if ( _ImageList != null )
					return _ImageList;

				_ImageList = new ImageList();
				for ( int i = 0; i < UI.UIResource.ImgName.Length; i++ )
				{
					object img = UI.UIResource.Resource[ImgName[i].Trim()];
					// Icon does not derive from Image, so without ToBitmap the cast below would
					// throw InvalidCastException. A resource that is neither an Icon nor an Image
					// still throws there.
					if ( img is Icon )
						img = ((Icon)img).ToBitmap();
					_ImageList.Images.Add((Image)img);
				}
				return _ImageList;
			}
		}

		/// <summary>
		/// Order matters here: entry i becomes image i. For example, Save.bmp at position 56 is the
		/// image that UIResourceIndex.Save selects.
		/// </summary>
		static public string[] ImgName = new string[]
		{
			"Assort.bmp",
			"Chapter.bmp",
			"ComputeAll.bmp",
			"ComputeOne.bmp",
			"Copy.bmp",
			"Delete.bmp",
			"DeleteNode.bmp",
			"DlgTital.bmp",
            "DragLock.bmp",
			"EditCell.bmp",
			"EditGG.bmp",
			"Excel.bmp",
			"Exit.bmp",
			"ExportToFile.bmp",
			"Fee.bmp",
			"FetchFee.bmp",
			"Filter.bmp",
			"Hand.bmp",
			"help.bmp",
			"ImportFromFile.bmp",
			"ImportFromOther.bmp",
			"ImportRation.bmp",
			"Insert.bmp",
			"InsertSlib.bmp",
			"InsertSlib_First.bmp",
			"InsertSub.bmp",
			"InsertSub_First.bmp",
			"ItemProperty.bmp",
			"Kiyun1.ico",
			"KiYun2.ico",
			"List.bmp",
			"Lock.ico",
			"Log.bmp",
			"Machine.bmp",
			"MachTreeId.bmp",
			"Manual.bmp",
			"ManualNew.bmp",
			"MatchFee.bmp",
			"Material.bmp",
			"MoveDown.bmp",
			"MoveLeft.bmp",
			"MoveRight.bmp",
			"MoveUp.bmp",
			"New.bmp",
			"NewRation.bmp",
			"OneNum.bmp",
			"Open.bmp",
			"OpenCell.bmp",
			"Option.bmp",
			"PageSetup.bmp",
			"Paste.bmp",
			"Preview.bmp",
			"RedDownTh.ico",
			"Refresh.bmp",
			"Replace.bmp",
			"ReportOption.bmp",
			"Save.bmp",
			"SaveAs.bmp",
			"Semi.bmp",
			"ShowHideLeft.bmp",
			"Sum.bmp",
			"test.bmp",
			"Tree.bmp",
			"UnSort.bmp",
			"zz_icon000.ico",
			"zz_icon3.ico",
			"zz_icon5.ico",
			"zz_icon6.ico",
			"zz_icon7.ico",
			"zz_icon8.ico",
			"zz-icon2.ico",
            "downarrow.bmp",
            "uparrow.bmp",
            "Question.bmp",
            "install.gif",
            "Drive.ico",
            "00Word",
            "00Excel",
            "00Calculate",
            "PageBasePrice",
            " PageGs01",
            " PagePeopleMove ",
            "PagePrice",
            "PageProperty",
            "PageSum",
            "PageReport",
            "help00.ico",
            "综合流量"
        };

        static public UIResource Resource = new UI.UIResource();
        /// <summary>
        /// Reads a resource file named "image" from the program folder, whatever the current
        /// working directory is.
        /// </summary>
        public static System.Resources.ResourceManager m_ResourceManager = System.Resources.ResourceManager.CreateFileBasedResourceManager("image", AppDomain.CurrentDomain.BaseDirectory, null);

		static private ImageList _ImageList = null;
	}
}
