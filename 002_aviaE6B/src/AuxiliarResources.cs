/*
 * Form that loads 77 embedded images into a 16x16 image list and shows one centered label.
 */
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;


namespace aviaE6B {
	/// <summary>
	/// Summary description for AuxiliarResources.
	/// </summary>
	public class AuxiliarResources : System.Windows.Forms.Form {
		private System.Windows.Forms.Label label1;
		/// <summary>
		/// The image at index 0 is "resource" and index N is "resourceN", because images are added
		/// in that order.
		/// </summary>
		private System.Windows.Forms.ImageList imageList1;

		public AuxiliarResources() {
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
		}

		protected override void Dispose( bool disposing ) {
			// Clean up any resources being used. The image list is in no container, so it is
			// disposed here.
			if (disposing)
				imageList1.Dispose();
			// Called after the image list is released.
			base.Dispose( disposing );
		}

		private void InitializeComponent()
		{
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(AuxiliarResources)); 

			imageList1 = new System.Windows.Forms.ImageList();
			label1 = new System.Windows.Forms.Label();
			imageList1.Images.Add(((System.Drawing.Image)(resources.GetObject("resource"))));
			imageList1.Images.Add(((System.Drawing.Image)(resources.GetObject("resource1"))));
			imageList1.Images.Add(((System.Drawing.Image)(resources.GetObject("resource2"))));
			imageList1.Images.Add(((System.Drawing.Image)(resources.GetObject("resource3"))));
			imageList1.Images.Add(((System.Drawing.Image)(resources.GetObject("resource4"))));
			imageList1.Images.Add(((System.Drawing.Image)(resources.GetObject("resource5"))));
			imageList1.Images.Add(((System.Drawing.Image)(resources.GetObject("resource6"))));
			imageList1.Images.Add(((System.Drawing.Image)(resources.GetObject("resource7"))));
			imageList1.Images.Add(((System.Drawing.Image)(resources.GetObject("resource8"))));
			imageList1.Images.Add(((System.Drawing.Image)(resources.GetObject("resource9"))));
			imageList1.Images.Add(((System.Drawing.Image)(resources.GetObject("resource10"))));
			imageList1.Images.Add(((System.Drawing.Image)(resources.GetObject("resource11"))));
			imageList1.Images.Add(((System.Drawing.Image)(resources.GetObject("resource12"))));
			imageList1.Images.Add(((System.Drawing.Image)(resources.GetObject("resource13"))));
			imageList1.Images.Add(((System.Drawing.Image)(resources.GetObject("resource14"))));
			imageList1.Images.Add(((System.Drawing.Image)(resources.GetObject("resource15"))));
			imageList1.Images.Add(((System.Drawing.Image)(resources.GetObject("resource16"))));
			imageList1.Images.Add(((System.Drawing.Image)(resources.GetObject("resource17"))));
			imageList1.Images.Add(((System.Drawing.Image)(resources.GetObject("resource18"))));
			imageList1.Images.Add(((System.Drawing.Image)(resources.GetObject("resource19"))));
			imageList1.Images.Add(((System.Drawing.Image)(resources.GetObject("resource20"))));
			imageList1.Images.Add(((System.Drawing.Image)(resources.GetObject("resource21"))));
			imageList1.Images.Add(((System.Drawing.Image)(resources.GetObject("resource22"))));
			imageList1.Images.Add(((System.Drawing.Image)(resources.GetObject("resource23"))));
			imageList1.Images.Add(((System.Drawing.Image)(resources.GetObject("resource24"))));
			imageList1.Images.Add(((System.Drawing.Image)(resources.GetObject("resource25"))));
			imageList1.Images.Add(((System.Drawing.Image)(resources.GetObject("resource26"))));
			imageList1.Images.Add(((System.Drawing.Image)(resources.GetObject("resource27"))));
			imageList1.Images.Add(((System.Drawing.Image)(resources.GetObject("resource28"))));
			imageList1.Images.Add(((System.Drawing.Image)(resources.GetObject("resource29"))));
			imageList1.Images.Add(((System.Drawing.Image)(resources.GetObject("resource30"))));
			imageList1.Images.Add(((System.Drawing.Image)(resources.GetObject("resource31"))));
			imageList1.Images.Add(((System.Drawing.Image)(resources.GetObject("resource32"))));
			imageList1.Images.Add(((System.Drawing.Image)(resources.GetObject("resource33"))));
			imageList1.Images.Add(((System.Drawing.Image)(resources.GetObject("resource34"))));
			imageList1.Images.Add(((System.Drawing.Image)(resources.GetObject("resource35"))));
			imageList1.Images.Add(((System.Drawing.Image)(resources.GetObject("resource36"))));
			imageList1.Images.Add(((System.Drawing.Image)(resources.GetObject("resource37"))));
			imageList1.Images.Add(((System.Drawing.Image)(resources.GetObject("resource38"))));
			imageList1.Images.Add(((System.Drawing.Image)(resources.GetObject("resource39"))));
			imageList1.Images.Add(((System.Drawing.Image)(resources.GetObject("resource40"))));
			imageList1.Images.Add(((System.Drawing.Image)(resources.GetObject("resource41"))));
			imageList1.Images.Add(((System.Drawing.Image)(resources.GetObject("resource42"))));
			imageList1.Images.Add(((System.Drawing.Image)(resources.GetObject("resource43"))));
			imageList1.Images.Add(((System.Drawing.Image)(resources.GetObject("resource44"))));
			imageList1.Images.Add(((System.Drawing.Image)(resources.GetObject("resource45"))));
			imageList1.Images.Add(((System.Drawing.Image)(resources.GetObject("resource46"))));
			imageList1.Images.Add(((System.Drawing.Image)(resources.GetObject("resource47"))));
			imageList1.Images.Add(((System.Drawing.Image)(resources.GetObject("resource48"))));
			imageList1.Images.Add(((System.Drawing.Image)(resources.GetObject("resource49"))));
			imageList1.Images.Add(((System.Drawing.Image)(resources.GetObject("resource50"))));
			imageList1.Images.Add(((System.Drawing.Image)(resources.GetObject("resource51"))));
			imageList1.Images.Add(((System.Drawing.Image)(resources.GetObject("resource52"))));
			imageList1.Images.Add(((System.Drawing.Image)(resources.GetObject("resource53"))));
			imageList1.Images.Add(((System.Drawing.Image)(resources.GetObject("resource54"))));
			imageList1.Images.Add(((System.Drawing.Image)(resources.GetObject("resource55"))));
			imageList1.Images.Add(((System.Drawing.Image)(resources.GetObject("resource56"))));
			imageList1.Images.Add(((System.Drawing.Image)(resources.GetObject("resource57"))));
			imageList1.Images.Add(((System.Drawing.Image)(resources.GetObject("resource58"))));
			imageList1.Images.Add(((System.Drawing.Image)(resources.GetObject("resource59"))));
			imageList1.Images.Add(((System.Drawing.Image)(resources.GetObject("resource60"))));
			imageList1.Images.Add(((System.Drawing.Image)(resources.GetObject("resource61"))));
			imageList1.Images.Add(((System.Drawing.Image)(resources.GetObject("resource62"))));
			imageList1.Images.Add(((System.Drawing.Image)(resources.GetObject("resource63"))));
			imageList1.Images.Add(((System.Drawing.Image)(resources.GetObject("resource64"))));
			imageList1.Images.Add(((System.Drawing.Image)(resources.GetObject("resource65"))));
			imageList1.Images.Add(((System.Drawing.Image)(resources.GetObject("resource66"))));
			imageList1.Images.Add(((System.Drawing.Image)(resources.GetObject("resource67"))));
			imageList1.Images.Add(((System.Drawing.Image)(resources.GetObject("resource68"))));
			imageList1.Images.Add(((System.Drawing.Image)(resources.GetObject("resource69"))));
			imageList1.Images.Add(((System.Drawing.Image)(resources.GetObject("resource70"))));
			imageList1.Images.Add(((System.Drawing.Image)(resources.GetObject("resource71"))));
			imageList1.Images.Add(((System.Drawing.Image)(resources.GetObject("resource72"))));
			imageList1.Images.Add(((System.Drawing.Image)(resources.GetObject("resource73"))));
			imageList1.Images.Add(((System.Drawing.Image)(resources.GetObject("resource74"))));
			imageList1.Images.Add(((System.Drawing.Image)(resources.GetObject("resource75"))));
			imageList1.Images.Add(((System.Drawing.Image)(resources.GetObject("resource76"))));
			imageList1.ImageSize = new System.Drawing.Size(16, 16);
			
			//
			// label1
			//
			label1.Location = new System.Drawing.Point(80, 56);
			label1.Size = new System.Drawing.Size(96, 16);
			label1.Text = "label1";
			label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			this.Controls.Add(label1);

			// 
			// AuxiliarResources
			//
			this.Text = "AuxiliarResources";

		}
	}
}
