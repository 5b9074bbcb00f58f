/*
 * Shows a modal activation dialog where the user types a licensee name and a serial made of four
 * four-character hex groups. A full group moves focus to the next box, and every text box raises
 * the soft input panel when it gets focus. On load, the form creates the Device used for
 * verification, swaps in a disk background if one exists, and paints its field labels onto that
 * image. Register checks the format, then passes the upper-cased serial, licensee and fixed
 * product and version strings to mdev.VS. On success it writes the registry values that Support
 * reads and closes with DialogResult.OK.
 */
using System;
using System.Drawing;
using System.IO;
using System.ComponentModel;
using System.Windows.Forms;
using Settings;

namespace aviaE6B
{
	public class Registration : System.Windows.Forms.Form
	{
		internal System.Windows.Forms.TextBox LicenseeBox;
		internal System.Windows.Forms.TextBox p4box;
		internal System.Windows.Forms.Button btnRegister;
		internal System.Windows.Forms.TextBox p3box;
		internal System.Windows.Forms.TextBox p2box;
		internal System.Windows.Forms.TextBox p1box;
		internal System.Windows.Forms.PictureBox PictureBox1;
		/// <summary>
		/// Assigned only in Registration_Load, so btnRegister_Click depends on the form having
		/// loaded first.
		/// </summary>
		public Device mdev;
		private System.Windows.Forms.Button btnCancel;

		private System.Windows.Forms.ToolBar toolBar1;

		/// <summary>
		/// Only valid inside Registration_Load, where it is created on the picture's image and
		/// disposed before the method returns.
		/// </summary>
		private System.Drawing.Graphics g;

		/// <summary>
		/// Caption for every message box this form shows.
		/// </summary>
		private string AppHeaderName="AVIA (E6-B)";

		public Registration()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

			
		}
		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void  Dispose( bool disposing )
		{
			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			System.Resources.ResourceManager resources= new System.Resources.ResourceManager(typeof(Registration));
			this.LicenseeBox=new System.Windows.Forms.TextBox();
			this.p4box=new System.Windows.Forms.TextBox();
			this.btnRegister=new System.Windows.Forms.Button();
			this.p3box=new System.Windows.Forms.TextBox();
			this.p2box=new System.Windows.Forms.TextBox();
			this.p1box=new System.Windows.Forms.TextBox();
			this.PictureBox1=new System.Windows.Forms.PictureBox();
			this.btnCancel=new System.Windows.Forms.Button();
			this.toolBar1=new System.Windows.Forms.ToolBar();
			this.LicenseeBox.BackColor=System.Drawing.Color.AliceBlue;
			this.LicenseeBox.Font=new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular);
			this.LicenseeBox.Location=new System.Drawing.Point(83, 128);
			this.LicenseeBox.Size=new System.Drawing.Size(149, 19);
			this.LicenseeBox.Text="";
			this.LicenseeBox.GotFocus+=new System.EventHandler(this.LicenseeBox_GotFocus);
			this.p4box.BackColor=System.Drawing.Color.AliceBlue;
			this.p4box.Font=new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular);
			this.p4box.Location=new System.Drawing.Point(200, 168);
			this.p4box.MaxLength=4;
			this.p4box.Size=new System.Drawing.Size(32, 19);
			this.p4box.Text="";
			this.p4box.GotFocus+=new System.EventHandler(this.p4box_GotFocus);
			this.p4box.TextChanged+=new System.EventHandler(this.p4box_TextChanged);
			this.btnRegister.Font=new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular);
			this.btnRegister.Location=new System.Drawing.Point(160, 208);
			this.btnRegister.Size=new System.Drawing.Size(64, 22);
			this.btnRegister.Text="Register";
			this.btnRegister.Click+=new System.EventHandler(this.btnRegister_Click);
			this.p3box.BackColor=System.Drawing.Color.AliceBlue;
			this.p3box.Font=new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular);
			this.p3box.Location=new System.Drawing.Point(161, 168);
			this.p3box.MaxLength=4;
			this.p3box.Size=new System.Drawing.Size(32, 19);
			this.p3box.Text="";
			this.p3box.GotFocus+=new System.EventHandler(this.p3box_GotFocus);
			this.p3box.TextChanged+=new System.EventHandler(this.p3box_TextChanged);
			this.p2box.BackColor=System.Drawing.Color.AliceBlue;
			this.p2box.Font=new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular);
			this.p2box.Location=new System.Drawing.Point(122, 168);
			this.p2box.MaxLength=4;
			this.p2box.Size=new System.Drawing.Size(32, 19);
			this.p2box.Text="";
			this.p2box.GotFocus+=new System.EventHandler(this.p2box_GotFocus);
			this.p2box.TextChanged+=new System.EventHandler(this.p2box_TextChanged);
			this.p1box.BackColor=System.Drawing.Color.AliceBlue;
			this.p1box.Font=new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular);
			this.p1box.Location=new System.Drawing.Point(83, 168);
			this.p1box.MaxLength=4;
			this.p1box.Size=new System.Drawing.Size(32, 19);
			this.p1box.Text="";
			this.p1box.GotFocus+=new System.EventHandler(this.p1box_GotFocus);
			this.p1box.TextChanged+=new System.EventHandler(this.p1box_TextChanged);
			this.PictureBox1.Image=((System.Drawing.Image)(resources.GetObject("PictureBox1.Image")));
			this.PictureBox1.Size=new System.Drawing.Size(240, 328);
			this.btnCancel.Font=new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular);
			this.btnCancel.Location=new System.Drawing.Point(88, 208);
			this.btnCancel.Size=new System.Drawing.Size(64, 22);
			this.btnCancel.Text="Cancel";
			this.btnCancel.Click+=new System.EventHandler(this.btnCancel_Click);
			this.ClientSize=new System.Drawing.Size(250, 303);
			this.ControlBox=false;
			this.Controls.Add(this.btnCancel);
			this.Controls.Add(this.LicenseeBox);
			this.Controls.Add(this.p4box);
			this.Controls.Add(this.btnRegister);
			this.Controls.Add(this.p3box);
			this.Controls.Add(this.p2box);
			this.Controls.Add(this.p1box);
			this.Controls.Add(this.PictureBox1);
			this.Controls.Add(this.toolBar1);
			this.Text="AVIA (E6-B)";
			this.Load+=new System.EventHandler(this.Registration_Load);
		}
		#endregion

		/// <summary>
		/// Replaces the resource image only when aviaReg.jpg exists in the working directory. The
		/// old image is disposed before the reference is overwritten. Without the file, the
		/// designer image and its 240x328 size stay.
		/// </summary>
		private void Load_Background()
		{
			string path="aviaReg.jpg";
			if(File.Exists(path))
			{
				if(PictureBox1.Image!=null)
				{
					PictureBox1.Image.Dispose();
				}
				PictureBox1.Image=new Bitmap(path);
				PictureBox1.Size=new Size(240,300);
			}
			return;

		}
		private void btnRegister_Click(object sender, System.EventArgs e)
		{
			// The format check runs first, so blank serial boxes already fail here; the later
			// "enter all data" message is reached only when the licensee box is empty.
			if(ValidateSerialFormat()==false)
			{
				MessageBox.Show("Invalid activation key format!", AppHeaderName);
				return;
			}

			if((this.LicenseeBox.Text!="") && (this.p1box.Text!="") && (this.p2box.Text!="") && (this.p3box.Text!="") && (this.p4box.Text!=""))
			{
				string sn=this.p1box.Text+"-"+this.p2box.Text+"-"+this.p3box.Text+"-"+this.p4box.Text;
				// All four arguments are upper-cased, so lower-case hex or licensee input yields
				// the same call as upper-case.
				if (mdev.VS(sn.ToUpper(),"AviaE6B".ToUpper(),this.LicenseeBox.Text.ToUpper(),"1.0".ToUpper())==false)
				{
					MessageBox.Show("Invalid ActivationKey !", AppHeaderName);
					return;
				}
				else
				{
					// The serial is stored as the user typed it, since sn itself is not
					// upper-cased.
					WriteInfo(sn);
					this.DialogResult = DialogResult.OK;
					return;
				}
			}
			MessageBox.Show("Please enter all the registration data!", AppHeaderName);
		}

		private void LicenseeBox_GotFocus(object sender, System.EventArgs e)
		{
			Sip.Show();
		}

		private void p1box_TextChanged(object sender, System.EventArgs e)
		{
			// Once the fourth character arrives (MaxLength caps it there), focus moves on and the
			// next box's text is fully selected, so typing overwrites it.
			if(this.p1box.Text.Length==4)
			{
				this.p2box.Focus();
				this.p2box.SelectionStart=0;
				this.p2box.SelectionLength=4;
			}
		}

		private void p1box_GotFocus(object sender, System.EventArgs e)
		{
			Sip.Show();
		}

		private void p2box_TextChanged(object sender, System.EventArgs e)
		{
			if(this.p2box.Text.Length==4)
			{
				this.p3box.Focus();
				this.p3box.SelectionStart=0;
				this.p3box.SelectionLength=4;
			}
		}

		private void p2box_GotFocus(object sender, System.EventArgs e)
		{
			Sip.Show();
		}

		private void p3box_TextChanged(object sender, System.EventArgs e)
		{
			if(this.p3box.Text.Length==4)
			{
				this.p4box.Focus();
				this.p4box.SelectionStart=0;
				this.p4box.SelectionLength=4;
			}
		}

		private void p3box_GotFocus(object sender, System.EventArgs e)
		{
			Sip.Show();
		}

		private void p4box_TextChanged(object sender, System.EventArgs e)
		{
			// The last group sends focus to Register instead of another box.
			if(this.p4box.Text.Length==4)
			{
				this.btnRegister.Focus();
			}
		}

		private void p4box_GotFocus(object sender, System.EventArgs e)
		{
			Sip.Show();
		}
		/// <summary>
		/// First requires exactly four characters per box, then requires each of the 16 joined
		/// characters to be a hex digit in either case; for example, "12G4" fails at 'G'.
		/// </summary>
		private bool ValidateSerialFormat()
		{
			if (this.p1box.Text.Length!=4 || this.p2box.Text.Length!=4 || this.p3box.Text.Length!=4 || this.p4box.Text.Length!=4 )
			{
				return false;
			}
			char[] ch1=new char[]{'0','1','2','3','4','5','6','7','8','9','A','B','C','D','E','F','a','b','c','d','e','f'};
			string ser_p=this.p1box.Text+this.p2box.Text+this.p3box.Text+this.p4box.Text;
			
			char[] c_ser_p=ser_p.ToCharArray();
			foreach(char c1 in c_ser_p)
			{
				bool ok=false;
				foreach(char c2 in ch1)
				{
					if(c1==c2)
					{ok=true;break;}
				}
				if(ok==false)
					return false;
			}
			return true;
		}

		/// <summary>
		/// g must be taken after Load_Background has set the final image. The labels are drawn on
		/// the bitmap rather than added as controls, and g is disposed once they are built.
		/// </summary>
		private void Registration_Load(object sender, System.EventArgs e)
		{
			mdev = new Device();
			Load_Background();
			g=Graphics.FromImage(this.PictureBox1.Image);
			CustomLabel n1 = new CustomLabel("Licencee:",new Font("Tahoma",8,FontStyle.Regular),Color.Black,new Point(186,112),g);
			CustomLabel n2 = new CustomLabel("Serial number:",new Font("Tahoma",8,FontStyle.Regular),Color.Black,new Point(164,154),g);

			CustomLabel n3 = new CustomLabel("-",new Font("Tahoma",9,FontStyle.Regular),Color.Black,new Point(117,172),g);
			CustomLabel n4 = new CustomLabel("-",new Font("Tahoma",9,FontStyle.Regular),Color.Black,new Point(156,172),g);
			CustomLabel n5 = new CustomLabel("-",new Font("Tahoma",9,FontStyle.Regular),Color.Black,new Point(195,172),g);
			g.Dispose();
			

		}
		
		/// <summary>
		/// Stores mdev.expDate as Current3 under the current-user key and as Current2 under the
		/// local-machine key, which Support.LoadParameters reads for a registered state. It also
		/// stores the serial and a Registred flag of 1, which Support.State tests.
		/// </summary>
		private void WriteInfo(string sn)
		{		
			InterfaceR Book=new InterfaceR();
			Book.WriteValueCU("Security\\WCE4","Current3",Convert.ToInt32(mdev.expDate));
			Book.WriteValueLM("Security\\System\\Check","Current2",Convert.ToInt32(mdev.expDate));
			Book.WriteValueLM("SOFTWARE\\ZALRARO CORP\\FC","SN",sn);
			Book.WriteValueLM("SOFTWARE\\ZALRARO CORP\\FC","Registred",1);
			// LAT becomes today's day number, the value Support.Check compares against the current
			// day.
			Book.WriteValueLM("Security\\System\\Check","LAT",DateDiff(new DateTime(1970, 1, 1), DateTime.Today));

		}
	
		private void btnCancel_Click(object sender, System.EventArgs e)
		{
			this.DialogResult = DialogResult.Cancel;
		}

		/// <summary>
		/// Whole days from startDate to endDate, computed from the tick difference; an earlier
		/// endDate gives a negative count. With two midnights ten days apart, the result is 10. Any
		/// exception, such as an overflow in Convert.ToInt32, is shown in a message box, and -1 is
		/// returned.
		/// </summary>
		public static int DateDiff(DateTime startDate, DateTime endDate)
		{

			int diffDate = 0;

			try
			{


				TimeSpan TS = new TimeSpan(endDate.Ticks - startDate.Ticks);


				diffDate = Convert.ToInt32(TS.TotalDays);


			}


			catch (Exception ex)
			{
				diffDate = -1; // indicates error
				MessageBox.Show(ex.ToString() + ". Diff " + diffDate);
				


			}

			return diffDate;

		}


	}

	/// <summary>
	/// The Win32 predefined registry root handle values, typed as uint.
	/// </summary>
	internal enum RootKeys : uint
	{
		ClassesRoot = 0x80000000,
		CurrentUser = 0x80000001,
		LocalMachine = 0x80000002,
		Users = 0x80000003,
	}
}
