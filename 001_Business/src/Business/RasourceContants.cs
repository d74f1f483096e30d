using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Business
{
	/// <summary>
	/// 资源容器: the images behind ResourceMange.Images. Their art is not available, so the list
	/// holds blank 16×16 placeholders in the four places the program uses (index 3 marks a unit
	/// price row that failed to load).
	/// </summary>
	public class RasourceContants : Component
	{
		public ImageList imageList;

		public RasourceContants()
		{
			imageList = new ImageList();
			imageList.ImageSize = new Size(16, 16);
			imageList.ColorDepth = ColorDepth.Depth32Bit;
			for (int i = 0; i < 4; i++)
				imageList.Images.Add(new Bitmap(16, 16));
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing) imageList.Dispose();
			base.Dispose(disposing);
		}
	}
}
