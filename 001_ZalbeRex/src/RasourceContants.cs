using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace ZalbeRex
{
	/// <summary>
	/// 资源常量：程序共用的图片集合，由 ResourceMange 共享一个实例。
	/// Index 3 is the mark PrjPriceRation draws in the row header of a row that may not be edited.
	/// The pictures are blank placeholders of the list's size.
	/// </summary>
	public class RasourceContants : Component
	{
		public ImageList imageList;
		private IContainer components = null;

		/// <summary>
		/// Number of pictures the list holds; the callers read index 3.
		/// </summary>
		private const int ImageCount = 4;

		public RasourceContants()
		{
			InitializeComponent();
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				if (components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}

		private void InitializeComponent()
		{
			this.components = new Container();
			this.imageList = new ImageList(this.components);
			this.imageList.ColorDepth = ColorDepth.Depth32Bit;
			this.imageList.ImageSize = new Size(16, 16);
			this.imageList.TransparentColor = Color.Transparent;
			for (int i = 0; i < ImageCount; i++)
				this.imageList.Images.Add(new Bitmap(16, 16));
		}
	}
}
