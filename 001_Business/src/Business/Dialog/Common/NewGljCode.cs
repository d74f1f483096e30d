/*
 * Form with no controls: InitializeComponent only creates an empty component container, and
 * Dispose releases that container before the base form's disposal runs.
 */
using System.ComponentModel;
using System.Windows.Forms;
using System.Drawing.Printing;
using C1.Win.C1FlexGrid;
using VBFUNC = Business;

namespace Business.Dialog.Common
{
	public class NewGljCode : WaterCost.Ixtator.BaseForm
	{

		private System.ComponentModel.IContainer components = null;
		
		public NewGljCode()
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
			this.components = new System.ComponentModel.Container();
		}
	}
}
